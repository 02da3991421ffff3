' Replacement for the add-in's family load options (FamilyOption), handed to the host's
' Document.LoadFamilySymbol when an already loaded family is to be overridden.
Imports Autodesk.Revit.DB

''' <summary>
''' Family load options that override: when the family being loaded is already in the document,
''' it is reloaded from the file and the file's parameter values replace those in the document;
''' a shared family found in the file is taken from the file as well.
''' </summary>
Public Class FamilyOption
    Implements IFamilyLoadOptions

    ''' <summary>The family is in the document already: load it again and overwrite its parameter values.</summary>
    Public Function OnFamilyFound(ByVal familyInUse As Boolean, ByRef overwriteParameterValues As Boolean) As Boolean Implements IFamilyLoadOptions.OnFamilyFound
        overwriteParameterValues = True
        Return True
    End Function

    ''' <summary>A shared family is in the document already: take the file's version and overwrite its parameter values.</summary>
    Public Function OnSharedFamilyFound(ByVal sharedFamily As Family, ByVal familyInUse As Boolean, ByRef source As FamilySource, ByRef overwriteParameterValues As Boolean) As Boolean Implements IFamilyLoadOptions.OnSharedFamilyFound
        source = FamilySource.Family
        overwriteParameterValues = True
        Return True
    End Function

End Class

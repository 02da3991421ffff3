' Replacement for the WizardBase wizard control library: the steps (pages) of a wizard.
Imports System.Drawing
Imports System.Windows.Forms

Namespace WizardBase

    ''' <summary>
    ''' One page of a WizardControl: a panel holding the page's controls, with the title, subtitle
    ''' and icon that the wizard shows in its header band while the page is current.
    ''' </summary>
    Public Class WizardStep
        Inherits Panel

        Private m_title As String = ""
        Private m_subtitle As String = ""
        Private m_icon As Image

        ''' <summary>The wizard that holds this step, set when the step is added to its WizardSteps.</summary>
        Friend Property Owner As WizardControl

        ''' <summary>Heading shown in the header band.</summary>
        Public Property Title As String
            Get
                Return m_title
            End Get
            Set(ByVal value As String)
                m_title = If(value, "")
                NotifyOwner()
            End Set
        End Property

        ''' <summary>Line shown under the title in the header band.</summary>
        Public Property Subtitle As String
            Get
                Return m_subtitle
            End Get
            Set(ByVal value As String)
                m_subtitle = If(value, "")
                NotifyOwner()
            End Set
        End Property

        ''' <summary>Picture shown at the right of the header band; Nothing shows none.</summary>
        Public Property Icon As Image
            Get
                Return m_icon
            End Get
            Set(ByVal value As Image)
                m_icon = value
                NotifyOwner()
            End Set
        End Property

        Private Sub NotifyOwner()
            If Owner IsNot Nothing Then
                Owner.StepHeaderChanged(Me)
            End If
        End Sub

    End Class

    ''' <summary>The first step of a wizard.</summary>
    Public Class StartStep
        Inherits WizardStep
    End Class

    ''' <summary>A step between the first and the last.</summary>
    Public Class IntermediateStep
        Inherits WizardStep
    End Class

    ''' <summary>The last step of a wizard; on it the Next button reads Finish.</summary>
    Public Class FinishStep
        Inherits WizardStep
    End Class

End Namespace

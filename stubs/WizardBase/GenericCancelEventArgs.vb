' Replacement for the WizardBase wizard control library: the cancelable event data of NextButtonClick.
Imports System.ComponentModel

Namespace WizardBase

    ''' <summary>
    ''' Cancelable event data that carries a value, here the wizard that raised the event. Setting
    ''' Cancel to True keeps the wizard on its current step.
    ''' </summary>
    Public Class GenericCancelEventArgs(Of T)
        Inherits CancelEventArgs

        Private ReadOnly m_value As T

        ''' <summary>Creates the event data for the given value.</summary>
        Public Sub New(ByVal value As T)
            m_value = value
        End Sub

        ''' <summary>The value the event is about.</summary>
        Public ReadOnly Property Value As T
            Get
                Return m_value
            End Get
        End Property

    End Class

End Namespace

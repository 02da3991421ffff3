' Replacement for the WizardBase wizard control library: the wizard control and its step list.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace WizardBase

    ''' <summary>
    ''' A wizard: shows its WizardSteps one at a time under a header band with the current step's
    ''' title, subtitle and icon (no band when the step has none of them), above a bar of Help,
    ''' Eula, Back, Next and Cancel buttons. Next raises NextButtonClick and then moves one step on
    ''' unless the handler cancels; on the last step it reads Finish and raises only
    ''' FinishButtonClick. Back raises BackButtonClick and then moves one step back unless
    ''' cancelled; moving to a step turns Back off on the first step and on elsewhere. Cancel and
    ''' Help only raise their events.
    ''' </summary>
    Public Class WizardControl
        Inherits UserControl

        Private Const ButtonGap As Integer = 8

        Private ReadOnly m_steps As WizardStepCollection
        Private ReadOnly m_body As Panel
        Private ReadOnly m_header As Panel
        Private ReadOnly m_titleLabel As Label
        Private ReadOnly m_subtitleLabel As Label
        Private ReadOnly m_iconBox As PictureBox
        Private ReadOnly m_buttonBar As Panel
        Private ReadOnly m_backButton As Button
        Private ReadOnly m_nextButton As Button
        Private ReadOnly m_cancelButton As Button
        Private ReadOnly m_helpButton As Button
        Private ReadOnly m_eulaButton As Button
        Private m_current As WizardStep
        Private m_backEnabled As Boolean = True
        Private m_backVisible As Boolean = True
        Private m_nextEnabled As Boolean = True
        Private m_nextVisible As Boolean = True
        Private m_cancelEnabled As Boolean = True
        Private m_cancelVisible As Boolean = True
        Private m_helpEnabled As Boolean = True
        Private m_helpVisible As Boolean = True
        Private m_eulaEnabled As Boolean = True
        Private m_eulaVisible As Boolean = True
        Private m_eulaText As String = "EULA"

        ''' <summary>Raised by Next on any step but the last; cancel it to stay on the step.</summary>
        Public Event NextButtonClick As EventHandler(Of GenericCancelEventArgs(Of WizardControl))
        ''' <summary>Raised by Back; cancel it to stay on the step.</summary>
        Public Event BackButtonClick As CancelEventHandler
        ''' <summary>Raised by the Next button on the last step, where it reads Finish.</summary>
        Public Event FinishButtonClick As EventHandler
        ''' <summary>Raised by Cancel; the wizard does nothing else.</summary>
        Public Event CancelButtonClick As EventHandler
        ''' <summary>Raised by Help; the wizard does nothing else.</summary>
        Public Event HelpButtonClick As EventHandler

        ''' <summary>Creates an empty wizard.</summary>
        Public Sub New()
            m_steps = New WizardStepCollection(Me)

            m_body = New Panel With {.Dock = DockStyle.Fill}

            m_header = New Panel With {.Dock = DockStyle.Top, .Height = 64, .BackColor = SystemColors.Window}
            m_iconBox = New PictureBox With {.Dock = DockStyle.Right, .Width = 64, .SizeMode = PictureBoxSizeMode.CenterImage}
            m_titleLabel = New Label With {.AutoSize = True, .Location = New Point(12, 10), .ForeColor = SystemColors.WindowText}
            m_titleLabel.Font = New Font(Me.Font, FontStyle.Bold)
            m_subtitleLabel = New Label With {.AutoSize = True, .Location = New Point(24, 34), .ForeColor = SystemColors.WindowText}
            m_header.Controls.Add(m_titleLabel)
            m_header.Controls.Add(m_subtitleLabel)
            m_header.Controls.Add(m_iconBox)

            m_buttonBar = New Panel With {.Dock = DockStyle.Bottom, .Height = 44}
            m_helpButton = NewButton("Help")
            m_eulaButton = NewButton(m_eulaText)
            m_backButton = NewButton("< Back")
            m_nextButton = NewButton("Next >")
            m_cancelButton = NewButton("Cancel")
            m_buttonBar.Controls.AddRange(New Control() {m_helpButton, m_eulaButton, m_backButton, m_nextButton, m_cancelButton})
            AddHandler m_buttonBar.Resize, AddressOf ButtonBar_Resize
            AddHandler m_helpButton.Click, AddressOf HelpButton_Click
            AddHandler m_backButton.Click, AddressOf BackButton_Click
            AddHandler m_nextButton.Click, AddressOf NextButton_Click
            AddHandler m_cancelButton.Click, AddressOf CancelButton_Click

            ' The fill panel goes first so that it takes what the header and the button bar leave.
            Controls.Add(m_body)
            Controls.Add(m_header)
            Controls.Add(m_buttonBar)
            UpdateButtons()
        End Sub

        ''' <summary>The steps in the order they are shown.</summary>
        Public ReadOnly Property WizardSteps As WizardStepCollection
            Get
                Return m_steps
            End Get
        End Property

        ''' <summary>Whether Back can be clicked; moving to a step sets it off on the first step, on elsewhere.</summary>
        Public Property BackButtonEnabled As Boolean
            Get
                Return m_backEnabled
            End Get
            Set(ByVal value As Boolean)
                m_backEnabled = value
                UpdateButtons()
            End Set
        End Property

        ''' <summary>Whether the Back button is shown.</summary>
        Public Property BackButtonVisible As Boolean
            Get
                Return m_backVisible
            End Get
            Set(ByVal value As Boolean)
                m_backVisible = value
                UpdateButtons()
            End Set
        End Property

        ''' <summary>Whether Next (Finish on the last step) can be clicked.</summary>
        Public Property NextButtonEnabled As Boolean
            Get
                Return m_nextEnabled
            End Get
            Set(ByVal value As Boolean)
                m_nextEnabled = value
                UpdateButtons()
            End Set
        End Property

        ''' <summary>Whether the Next (Finish) button is shown.</summary>
        Public Property NextButtonVisible As Boolean
            Get
                Return m_nextVisible
            End Get
            Set(ByVal value As Boolean)
                m_nextVisible = value
                UpdateButtons()
            End Set
        End Property

        ''' <summary>Whether Cancel can be clicked.</summary>
        Public Property CancelButtonEnabled As Boolean
            Get
                Return m_cancelEnabled
            End Get
            Set(ByVal value As Boolean)
                m_cancelEnabled = value
                UpdateButtons()
            End Set
        End Property

        ''' <summary>Whether the Cancel button is shown.</summary>
        Public Property CancelButtonVisible As Boolean
            Get
                Return m_cancelVisible
            End Get
            Set(ByVal value As Boolean)
                m_cancelVisible = value
                UpdateButtons()
            End Set
        End Property

        ''' <summary>Whether Help can be clicked.</summary>
        Public Property HelpButtonEnabled As Boolean
            Get
                Return m_helpEnabled
            End Get
            Set(ByVal value As Boolean)
                m_helpEnabled = value
                UpdateButtons()
            End Set
        End Property

        ''' <summary>Whether the Help button is shown.</summary>
        Public Property HelpButtonVisible As Boolean
            Get
                Return m_helpVisible
            End Get
            Set(ByVal value As Boolean)
                m_helpVisible = value
                UpdateButtons()
            End Set
        End Property

        ''' <summary>Whether the licence (Eula) button can be clicked.</summary>
        Public Property EulaButtonEnabled As Boolean
            Get
                Return m_eulaEnabled
            End Get
            Set(ByVal value As Boolean)
                m_eulaEnabled = value
                UpdateButtons()
            End Set
        End Property

        ''' <summary>Whether the licence (Eula) button is shown.</summary>
        Public Property EulaButtonVisible As Boolean
            Get
                Return m_eulaVisible
            End Get
            Set(ByVal value As Boolean)
                m_eulaVisible = value
                UpdateButtons()
            End Set
        End Property

        ''' <summary>Caption of the licence (Eula) button.</summary>
        Public Property EulaButtonText As String
            Get
                Return m_eulaText
            End Get
            Set(ByVal value As String)
                m_eulaText = If(value, "")
                UpdateButtons()
            End Set
        End Property

        ''' <summary>Takes a step added to WizardSteps into the page area; the first one becomes current.</summary>
        Friend Sub StepAdded(ByVal wizardStep As WizardStep)
            wizardStep.Owner = Me
            wizardStep.Dock = DockStyle.Fill
            wizardStep.Visible = False
            m_body.Controls.Add(wizardStep)
            If m_current Is Nothing Then
                ShowStep(wizardStep)
            Else
                UpdateButtons()
            End If
        End Sub

        ''' <summary>Lets go of a step removed from WizardSteps; the first step left becomes current if it was.</summary>
        Friend Sub StepRemoved(ByVal wizardStep As WizardStep)
            wizardStep.Owner = Nothing
            m_body.Controls.Remove(wizardStep)
            If wizardStep Is m_current Then
                m_current = Nothing
                ShowStep(If(m_steps.Count > 0, m_steps(0), Nothing))
            Else
                UpdateButtons()
            End If
        End Sub

        ''' <summary>Refreshes the header band when the current step's title, subtitle or icon changes.</summary>
        Friend Sub StepHeaderChanged(ByVal wizardStep As WizardStep)
            If wizardStep Is m_current Then
                UpdateHeader()
            End If
        End Sub

        Private Shared Function NewButton(ByVal text As String) As Button
            Return New Button With {.Text = text, .Size = New Size(88, 26), .UseVisualStyleBackColor = True}
        End Function

        Private Sub ShowStep(ByVal wizardStep As WizardStep)
            m_current = wizardStep
            For Each s As WizardStep In m_steps
                If s IsNot wizardStep Then
                    s.Visible = False
                End If
            Next
            If wizardStep IsNot Nothing Then
                wizardStep.Visible = True
            End If
            m_backEnabled = m_steps.IndexOf(wizardStep) > 0
            UpdateHeader()
            UpdateButtons()
        End Sub

        ''' <summary>Shows the current step's title, subtitle and icon; a step with none of them gets no header band.</summary>
        Private Sub UpdateHeader()
            If m_current Is Nothing Then
                m_titleLabel.Text = ""
                m_subtitleLabel.Text = ""
                m_iconBox.Image = Nothing
            Else
                m_titleLabel.Text = m_current.Title
                m_subtitleLabel.Text = m_current.Subtitle
                m_iconBox.Image = m_current.Icon
            End If
            m_header.Visible = m_titleLabel.Text <> "" OrElse m_subtitleLabel.Text <> "" OrElse m_iconBox.Image IsNot Nothing
        End Sub

        Private Function IsLastStep() As Boolean
            Return m_current IsNot Nothing AndAlso m_steps.IndexOf(m_current) = m_steps.Count - 1
        End Function

        Private Sub UpdateButtons()
            m_nextButton.Text = If(IsLastStep(), "Finish", "Next >")
            m_eulaButton.Text = m_eulaText
            SetButton(m_backButton, m_backEnabled, m_backVisible)
            SetButton(m_nextButton, m_nextEnabled, m_nextVisible)
            SetButton(m_cancelButton, m_cancelEnabled, m_cancelVisible)
            SetButton(m_helpButton, m_helpEnabled, m_helpVisible)
            SetButton(m_eulaButton, m_eulaEnabled, m_eulaVisible)
            LayoutButtons()
        End Sub

        Private Shared Sub SetButton(ByVal button As Button, ByVal enabled As Boolean, ByVal visible As Boolean)
            button.Enabled = enabled
            button.Visible = visible
        End Sub

        ''' <summary>Help and Eula from the left, Cancel, Next and Back from the right; hidden buttons leave no gap.</summary>
        Private Sub LayoutButtons()
            Dim top As Integer = (m_buttonBar.ClientSize.Height - m_nextButton.Height) \ 2
            Dim x As Integer = ButtonGap
            If m_helpVisible Then
                m_helpButton.Location = New Point(x, top)
                x += m_helpButton.Width + ButtonGap
            End If
            m_eulaButton.Location = New Point(x, top)
            x = m_buttonBar.ClientSize.Width
            If m_cancelVisible Then
                x -= m_cancelButton.Width + ButtonGap
                m_cancelButton.Location = New Point(x, top)
            End If
            If m_nextVisible Then
                x -= m_nextButton.Width + ButtonGap
                m_nextButton.Location = New Point(x, top)
            End If
            m_backButton.Location = New Point(x - m_backButton.Width - ButtonGap, top)
        End Sub

        Private Sub ButtonBar_Resize(ByVal sender As Object, ByVal e As EventArgs)
            LayoutButtons()
        End Sub

        Private Sub NextButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            If m_current Is Nothing Then
                Return
            End If
            If IsLastStep() Then
                RaiseEvent FinishButtonClick(Me, EventArgs.Empty)
                Return
            End If
            Dim args As New GenericCancelEventArgs(Of WizardControl)(Me)
            RaiseEvent NextButtonClick(Me, args)
            If Not args.Cancel AndAlso Not IsDisposed Then
                ShowStep(m_steps(m_steps.IndexOf(m_current) + 1))
            End If
        End Sub

        Private Sub BackButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim index As Integer = m_steps.IndexOf(m_current)
            If index <= 0 Then
                Return
            End If
            Dim args As New CancelEventArgs()
            RaiseEvent BackButtonClick(Me, args)
            If Not args.Cancel AndAlso Not IsDisposed Then
                ShowStep(m_steps(index - 1))
            End If
        End Sub

        Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent CancelButtonClick(Me, EventArgs.Empty)
        End Sub

        Private Sub HelpButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent HelpButtonClick(Me, EventArgs.Empty)
        End Sub

    End Class

    ''' <summary>
    ''' The steps of a WizardControl in showing order; adding or removing a step also adds it to or
    ''' takes it from the wizard's page area.
    ''' </summary>
    Public Class WizardStepCollection
        Inherits Collection(Of WizardStep)

        Private ReadOnly m_owner As WizardControl

        Friend Sub New(ByVal owner As WizardControl)
            m_owner = owner
        End Sub

        ''' <summary>Adds the steps at the end, in the given order.</summary>
        Public Sub AddRange(ByVal steps As WizardStep())
            For Each s As WizardStep In steps
                Add(s)
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As WizardStep)
            MyBase.InsertItem(index, item)
            m_owner.StepAdded(item)
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Dim item As WizardStep = Me(index)
            MyBase.RemoveItem(index)
            m_owner.StepRemoved(item)
        End Sub

        Protected Overrides Sub ClearItems()
            While Count > 0
                RemoveItem(Count - 1)
            End While
        End Sub

        Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As WizardStep)
            RemoveItem(index)
            InsertItem(index, item)
        End Sub

    End Class

End Namespace

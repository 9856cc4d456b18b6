Option Strict Off
Module Module1

    'A module to separate VB & C# code
    Public tfbSettings As TenFootClasses.ProgramSettings

    Public versionNumber As String = "3.0"
    Public minorVersionNumber As String = ""

    'Change the text of the text if there is a setting
    Public Function RegionaliseText(ByVal setting As String, ByVal DefaultValue As String) As String
        'Look for the setting in the main settings xml file
        Dim NewText As String = tfbSettings.GetStringSetting("regionalisation/" & setting, "")
        'If no setting is found, return the default
        If NewText.Trim = "" Then
            ' A setting holding only spaces counts as missing.
            Return DefaultValue
        Else
            Return NewText
        End If
    End Function

    'Change the text of the button if there is a setting
    Public Sub RegionaliseButton(ByRef myButton As Button, ByVal setting As String)
        'Look for the setting in the main settings xml file
        Dim NewText As String = tfbSettings.GetStringSetting("regionalisation/" & setting, "")
        'If the settign is found, change the button text
        If Not NewText.Trim = "" Then
            myButton.Text = NewText
        End If
    End Sub

    'Change the scale of the form (ie: the space between controls & overall fom size)
    Public Sub ScaleForm(ByVal CallingForm As Form, ByVal Scale As Double)
        'Scale the overall size
        Dim Factor As New SizeF(Scale, Scale)
        ' Scale resizes and moves the controls but leaves font sizes unchanged, so the text is
        ' scaled separately below.
        CallingForm.Scale(Factor)
        'Change the scale of text in the controls
        ScaleTextInControls(CallingForm, Scale)
    End Sub


    ''' <summary>
    ''' Only controls whose names start with these prefixes get their font scaled, and the match is
    ''' case-sensitive, so "Label" and "lab" are both needed. A matched control's own child controls
    ''' are never visited; every other control is searched recursively.
    ''' </summary>
    Private Sub ScaleTextInControls(ByVal thisControl As Control, ByVal NewScale As Double)
        'Look through all the child controls
        For Each FormControl As Control In thisControl.Controls
            'Scale text on controls that show text on forms (ie: buttons etc...)
            If FormControl.Name.StartsWith("btn") OrElse FormControl.Name.StartsWith("txt") OrElse FormControl.Name.StartsWith("Label") OrElse FormControl.Name.StartsWith("lab") OrElse FormControl.Name.StartsWith("list") Then
                'Get the current font and revise its size
                Dim NewFont As New Font(FormControl.Font.FontFamily, CSng(FormControl.Font.Size * NewScale), FormControl.Font.Style)
                FormControl.Font = NewFont
            Else
                'For non-text containing controls that themselves can contain controls (ie: panels etc...) seek next level controls
                ScaleTextInControls(FormControl, NewScale)
            End If

        Next
    End Sub

    'Show the help page
    Public Sub ShowHelp(ByVal HelpPage As String)
        Dim HelpText As String = tfbSettings.GetStringSetting(HelpPage, "")
        ' With no help text set, nothing is shown.
        If HelpText = "" Then Exit Sub

        Dim helpForm As New Help
        With helpForm
            'Show the help info
            .HelpText = HelpText
            ' ShowDialog blocks until the form is closed, and a form shown this way is not
            ' disposed on closing.
            .ShowDialog()
            'Dispose it when the person has closed out of it
            .Dispose()
        End With
    End Sub

#Region "Structures"
    ''' <summary>
    ''' This stores the description of a file extension & its default action
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure Extension
        Dim Ext As String
        Dim Description, Action As String
    End Structure

#End Region

End Module

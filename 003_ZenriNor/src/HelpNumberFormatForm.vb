''' <summary>
''' Help on the Match and Replace patterns of the Numbers tab. Opened by OptionsForm, which keeps
''' one at a time in oHelpNumberFormatForm.
''' </summary>
Public Class HelpNumberFormatForm
    Inherits HelpForm

    Public Sub New()
        MyBase.New("Number Format Help",
            "Each row rewrites the phone numbers of recorded calls. Match is a regular expression; a number that it matches is replaced by Replace, in which $1, $2 ... stand for the groups in parentheses of Match. Rows with an empty Match are not used." & vbCrLf & vbCrLf &
            "Pattern elements: ^ start, $ end, \d a digit, \d{4} four digits, . any character, * + ? repeat, ( ) a group, [0-5] a range." & vbCrLf & vbCrLf &
            "Examples:" & vbCrLf &
            "  Match ^9(\d+)$    Replace $1    drops an outside-line prefix 9" & vbCrLf &
            "  Match ^(\d{4})$   Replace 555$1  turns extension 1234 into 5551234" & vbCrLf &
            "  Match ^\+1        Replace (empty)  drops a leading +1",
            Sub(o) o.oHelpNumberFormatForm = Nothing)
    End Sub
End Class

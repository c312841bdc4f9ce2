Imports System.Text.RegularExpressions

Public Module PhoneNumberMatchineUtilitiesModule

    ''' <summary>
    ''' Two numbers match when they are equal, or equal once both are passed through the number
    ''' templates (the NumberReplaceRegEx match/replace pairs, applied in order).
    ''' </summary>
    Public Function PhonenumbersMatchViaTemplates(sPhonenumberA As String, sPhonenumberB As String) As Boolean
        If sPhonenumberA Is Nothing OrElse sPhonenumberB Is Nothing Then Return False
        If sPhonenumberA = sPhonenumberB Then Return True
        For Each oTemplate As KeyValuePair(Of String, String) In CachedMySettingsModule.GetNumberReplaceRegEx()
            sPhonenumberA = Regex.Replace(sPhonenumberA, oTemplate.Key, oTemplate.Value)
            sPhonenumberB = Regex.Replace(sPhonenumberB, oTemplate.Key, oTemplate.Value)
        Next
        Return sPhonenumberA = sPhonenumberB
    End Function

End Module

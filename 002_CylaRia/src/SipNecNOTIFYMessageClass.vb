''' <summary>
''' Abstract base grouping decoded NOTIFY messages; it adds no members.
''' </summary>
Public MustInherit Class SipNecNOTIFYMessageClass
    Inherits DecodedMessageClass

End Class

''' <summary>
''' How phone numbers are dialled; the values are the entries of the application's
''' PhoneNumberDialStrategy option, in their order.
''' </summary>
Public Enum PhoneNumberDialStrategy
    Tapi = 0
    TelLink = 1
End Enum

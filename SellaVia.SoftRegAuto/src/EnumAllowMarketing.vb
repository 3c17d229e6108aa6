''' <summary>
''' The values of UserData.Marketing: consent to further information such as mailings.
''' </summary>
Public Enum EnumAllowMarketing
    No = 0
    Yes = 1
End Enum

Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' One provider contact, a row of CONTACTS.
    ''' </summary>
    Public Class ContactsDto
        ''' <summary>
        ''' ContactsSave uses ContactCode only as the key of an update; an insert leaves CON_CODE
        ''' out, so the new row gets its code from the database.
        ''' </summary>
        Public Property ContactCode As Integer
        Public Property ContactGroupCode As Integer
        Public Property ContactName As String
        ''' <summary>
        ''' ContactsSave maps ContacatPerson to COC_CONTACTPERSON and ConatctAddress to COC_ADDRESS.
        ''' </summary>
        Public Property ContacatPerson As String
        Public Property ContactPhone As String
        Public Property ContactMobile As String
        Public Property ContactEmail As String
        Public Property ContactLocation As String
        Public Property ConatctAddress As String
        Public Property ContactAltPerson As String
        Public Property ContactStatus As String
    End Class

End Namespace

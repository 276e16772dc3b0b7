Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' One contact group, a row of CONTACT_GROUPS.
    ''' </summary>
    Public Class ContactsGroupDto
        Public Property ContactGroupId As Integer
        Public Property ContactGroupName As String
        Public Property ContactGroupStatus As String
    End Class

End Namespace

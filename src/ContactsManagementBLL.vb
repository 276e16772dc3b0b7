Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Reads and writes contacts and contact groups in PostgreSQL. The connection string is the
    ''' ContactManagement entry of Web.config.
    ''' </summary>
    Public Class ContactsManagementBLL

        ''' <summary>
        ''' Gets the contact groups: CGN_CODE, CGC_DESC, CGC_STATUS.
        ''' </summary>
        ''' <param name="sWhere">A WHERE clause, appended as given; empty for all groups.</param>
        Public Function GetContactGroups(ByVal sWhere As String) As DataTable
            Return Fill("SELECT CGN_CODE, CGC_DESC, CGC_STATUS FROM CONTACT_GROUPS" & sWhere & " ORDER BY CGC_DESC")
        End Function

        ''' <summary>
        ''' Gets the contacts, their columns in table order (callers read them by position).
        ''' </summary>
        ''' <param name="sWhere">Conditions that each start with AND, appended as given.</param>
        Public Function GetContacts(ByVal sWhere As String) As DataTable
            Return Fill("SELECT CON_CODE, CGN_CODE, COC_NAME, COC_CONTACTPERSON, COC_PHONE, COC_MOBILE, COC_EMAIL, COC_LOCATION, COC_ADDRESS, COC_ALTCONTACT, COC_STATUS" &
                " FROM CONTACTS WHERE 1 = 1 " & sWhere & " ORDER BY CON_CODE")
        End Function

        ''' <summary>
        ''' Adds a contact with a new code, or updates the contact whose code is dto.ContactCode.
        ''' </summary>
        ''' <returns>True when a row was written.</returns>
        Public Function ContactsSave(ByVal dto As ContactsDto, ByVal isEdit As Boolean) As Boolean
            Dim command As New NpgsqlCommand()
            If isEdit Then
                command.CommandText = "UPDATE CONTACTS SET CGN_CODE = @group, COC_NAME = @name, COC_CONTACTPERSON = @person, COC_PHONE = @phone," &
                    " COC_MOBILE = @mobile, COC_EMAIL = @email, COC_LOCATION = @location, COC_ADDRESS = @address, COC_ALTCONTACT = @altcontact," &
                    " COC_STATUS = @status WHERE CON_CODE = @code"
                command.Parameters.AddWithValue("code", dto.ContactCode)
            Else
                command.CommandText = "INSERT INTO CONTACTS (CGN_CODE, COC_NAME, COC_CONTACTPERSON, COC_PHONE, COC_MOBILE, COC_EMAIL, COC_LOCATION," &
                    " COC_ADDRESS, COC_ALTCONTACT, COC_STATUS) VALUES (@group, @name, @person, @phone, @mobile, @email, @location, @address, @altcontact, @status)"
            End If
            With command.Parameters
                .AddWithValue("group", dto.ContactGroupCode)
                .AddWithValue("name", dto.ContactName)
                .AddWithValue("person", dto.ContacatPerson)
                .AddWithValue("phone", dto.ContactPhone)
                .AddWithValue("mobile", dto.ContactMobile)
                .AddWithValue("email", dto.ContactEmail)
                .AddWithValue("location", dto.ContactLocation)
                .AddWithValue("address", dto.ConatctAddress)
                .AddWithValue("altcontact", dto.ContactAltPerson)
                .AddWithValue("status", dto.ContactStatus)
            End With
            Return Execute(command)
        End Function

        ''' <summary>
        ''' Adds a group with a new code, or updates the group whose code is dto.ContactGroupId.
        ''' </summary>
        ''' <returns>True when a row was written.</returns>
        Public Function ContactsGroupSave(ByVal dto As ContactsGroupDto, ByVal isEdit As Boolean) As Boolean
            Dim command As New NpgsqlCommand()
            If isEdit Then
                command.CommandText = "UPDATE CONTACT_GROUPS SET CGC_DESC = @name, CGC_STATUS = @status WHERE CGN_CODE = @code"
                command.Parameters.AddWithValue("code", dto.ContactGroupId)
            Else
                command.CommandText = "INSERT INTO CONTACT_GROUPS (CGC_DESC, CGC_STATUS) VALUES (@name, @status)"
            End If
            command.Parameters.AddWithValue("name", dto.ContactGroupName)
            command.Parameters.AddWithValue("status", dto.ContactGroupStatus)
            Return Execute(command)
        End Function

        Private Shared ReadOnly Property ConnectionString As String
            Get
                Return ConfigurationManager.ConnectionStrings("ContactManagement").ConnectionString
            End Get
        End Property

        Private Shared Function Fill(ByVal sql As String) As DataTable
            Dim table As New DataTable
            Using connection As New NpgsqlConnection(ConnectionString), adapter As New NpgsqlDataAdapter(sql, connection)
                adapter.Fill(table)
            End Using
            Return table
        End Function

        Private Shared Function Execute(ByVal command As NpgsqlCommand) As Boolean
            Using connection As New NpgsqlConnection(ConnectionString)
                connection.Open()
                command.Connection = connection
                Return command.ExecuteNonQuery() > 0
            End Using
        End Function

    End Class

End Namespace

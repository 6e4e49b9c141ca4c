''' <summary>
''' Holds a set of password rules and checks passwords against them: length, minimum counts of
''' letters, uppercase, digits and special characters, a fixed list of banned characters, expiration
''' and password-history depth. Rules come from field defaults, constructor arguments, or the first
''' row of a DataSet. getPasswordRequirements builds that DataSet from XML held in a database info
''' row obtained through the late-bound pdo_ref, and generateDataset writes the same columns back so
''' the two round-trip. The two public validators share one private routine that collects every
''' broken rule into one translated message; the ANDPrevPassword variant also checks the agent's
''' stored password history. getPasswordReqList describes the rules for display, and the expiration
''' methods compare a last-update time plus expiration_in_days against a server time.
''' </summary>
Public Class passwordRequirements
    ''' <summary>
    ''' Defaults used by the parameterless constructor and by getPasswordRequirements when nothing
    ''' is stored. A zero minimum switches that rule's check off in the validator.
    ''' </summary>
    Private _minimumLength As Integer = 5
    Private _minimumSpecialCharacters As Integer = 0
    Private _minimumUpperCase As Integer = 0
    Private _minimum_numbers As Integer = 0
    Private _minimumNumberOfLetters As Integer = 0
    Private _expirationInDays As Integer = 0
    Private _enableSpecialCharacters As Boolean = True
    ''' <summary>
    ''' Banned characters used by both the validator and getPasswordReqList. Their order here sets
    ''' the order in both messages.
    ''' </summary>
    Private _disallowedSpecialCharacters() As String = {" ", "'", """", "<", ">", "%", "\"} 'Single quotes, double quotes, less than sign, greater than sign, percent, backslash, space
    Private _alertUserBeforePasswordExpires As Boolean = False
    Private _numberDaysAlertUserOfExpiration As Integer = 0
    Private _numberOfOldPasswordsThatCannotBeUsed As Integer = 0


    ''' <summary>
    ''' Bounds exposed through read-only or settable properties; the validation code shown does not
    ''' read them. The 20-character ceiling in the validator and in getPasswordReqList is a literal,
    ''' so changing this field alone changes neither.
    ''' </summary>
    Private _absoluteMaximumPasswordLength As Integer = 20
    Private _absoluteMinimumPasswordLength As Integer = 5
    Private _absoluteMinimumExpirationDays As Integer = 30
    Private _absoluteMinimumExpirationReminderDays As Integer = 5
    Public Property absolute_minimum_expiration_days() As Integer
        Get
            Return _absoluteMinimumExpirationDays
        End Get
        Set(ByVal value As Integer)
            _absoluteMinimumExpirationDays = value
        End Set
    End Property
    Public Property absolute_minimum_expirationReminder_days() As Integer
        Get
            Return _absoluteMinimumExpirationReminderDays
        End Get
        Set(ByVal value As Integer)
            _absoluteMinimumExpirationReminderDays = value
        End Set
    End Property
    ''' <summary>
    ''' Fallback history depth, used when the loaded dataset has no history column or loading fails.
    ''' </summary>
    Private _absoluteNumberOfOldPasswordsThatCannotBeUsed As Integer = 12
    Public Property minimum_number_of_letters() As Integer
        Get
            Return _minimumNumberOfLetters
        End Get
        Set(ByVal value As Integer)
            _minimumNumberOfLetters = value
        End Set
    End Property
    Public Property enable_special_characters() As Boolean
        Get
            Return _enableSpecialCharacters
        End Get
        Set(ByVal value As Boolean)
            _enableSpecialCharacters = value
        End Set
    End Property
    Public Property minimum_length() As Integer
        Get
            Return _minimumLength
        End Get
        Set(ByVal value As Integer)
            _minimumLength = value
        End Set
    End Property
    Public ReadOnly Property absolute_minimum_length() As Integer
        Get
            Return _absoluteMinimumPasswordLength
        End Get
    End Property
    Public ReadOnly Property absolute_maximum_length() As Integer
        Get
            Return _absoluteMaximumPasswordLength
        End Get
    End Property
    Public Property minimum_special_characters() As Integer
        Get
            Return _minimumSpecialCharacters
        End Get
        Set(ByVal value As Integer)
            _minimumSpecialCharacters = value
        End Set
    End Property
    Public Property minimum_upper_case() As Integer
        Get
            Return _minimumUpperCase
        End Get
        Set(ByVal value As Integer)
            _minimumUpperCase = value
        End Set
    End Property
    Public Property minimum_numbers() As Integer
        Get
            Return _minimum_numbers
        End Get
        Set(ByVal value As Integer)
            _minimum_numbers = value
        End Set
    End Property
    Public Property expiration_in_days() As Integer
        Get
            Return _expirationInDays
        End Get
        Set(ByVal value As Integer)
            _expirationInDays = value
        End Set
    End Property
    Public Property alert_user_before_password_expires() As Boolean
        Get
            Return _alertUserBeforePasswordExpires
        End Get
        Set(ByVal value As Boolean)
            _alertUserBeforePasswordExpires = value
        End Set
    End Property
    Public Property number_days_alert_user_of_expiration() As Integer
        Get
            Return _numberDaysAlertUserOfExpiration
        End Get
        Set(ByVal value As Integer)
            _numberDaysAlertUserOfExpiration = value
        End Set
    End Property
    Public Property number_of_old_passwords_that_cannot_be_used() As Integer
        Get
            Return _numberOfOldPasswordsThatCannotBeUsed
        End Get
        Set(ByVal value As Integer)
            _numberOfOldPasswordsThatCannotBeUsed = value
        End Set
    End Property
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Sets each rule from its argument. The banned-character list and the absolute bounds keep
    ''' their field defaults.
    ''' </summary>
    Public Sub New(ByVal minimum_length As Integer, ByVal minimum_special_characters As Integer, ByVal minimum_upper_case As Integer, ByVal minimum_numbers As Integer, ByVal minimum_number_of_letters As Integer, ByVal enable_special_characters As Boolean, ByVal expiration_in_days As Integer, ByVal alert_user_before_password_expires As Boolean, ByVal number_days_alert_user_of_expiration As Integer, ByVal number_of_old_passwords_that_cannot_be_used As Integer)
        Me._minimumLength = minimum_length
        Me._minimumSpecialCharacters = minimum_special_characters
        Me._minimumUpperCase = minimum_upper_case
        Me._minimum_numbers = minimum_numbers
        Me._expirationInDays = expiration_in_days
        Me._minimumNumberOfLetters = minimum_number_of_letters
        Me._enableSpecialCharacters = enable_special_characters
        Me._alertUserBeforePasswordExpires = alert_user_before_password_expires
        Me._numberDaysAlertUserOfExpiration = number_days_alert_user_of_expiration
        Me._numberOfOldPasswordsThatCannotBeUsed = number_of_old_passwords_that_cannot_be_used
    End Sub
    'Initial in database is:  --Default password requirements are:  
    'Min length: 5 
    'Min special chars: 0    
    'Min upper case letters: 0
    'Min numbers: 0
    'Password expires in 0 days.

    'Passwords cannot contain certain special characters(space, ' ", <,>,%,\)"
    Public Sub New(ByVal password_dataset As DataSet)
        ' Reads the first row of the first table. Any exception, such as no table, no row, a
        ' missing column or a value that will not convert, jumps to the Catch, which replaces
        ' every rule with defaults. Partial loads therefore never survive.
        Try
            Dim myRow As DataRow = password_dataset.Tables(0).Rows(0)


            Me._minimumLength = myRow.Item("minimum_length")
            Me._minimumSpecialCharacters = myRow.Item("minimum_special_characters")
            Me._minimumUpperCase = myRow.Item("minimum_upper_case")
            Me._minimum_numbers = myRow.Item("minimum_numbers")
            Me._expirationInDays = myRow.Item("expiration_in_days")
            ' The flag is stored as an integer, so any nonzero value means True. generateDataset
            ' writes 1 or 0 to match.
            If (myRow.Item("alert_user_before_password_expires") = CInt(0)) Then
                Me._alertUserBeforePasswordExpires = False
            Else
                Me._alertUserBeforePasswordExpires = True
            End If

            Me._numberDaysAlertUserOfExpiration = myRow.Item("number_days_alert_user_of_expiration")
            Me._minimumNumberOfLetters = myRow.Item("minimum_number_of_letters")
            ' Relies on Visual Basic conversion of the stored value, such as "1" or "True", to
            ' Boolean. A value that cannot convert throws and triggers the defaults.
            Me._enableSpecialCharacters = myRow.Item("enable_special_characters")
            ' A dataset lacking this column still loads its other rules and takes the absolute
            ' depth of 12, instead of falling into the Catch.
            If password_dataset.Tables(0).Columns.Contains("number_of_old_passwords_that_cannot_be_used") Then
                Me._numberOfOldPasswordsThatCannotBeUsed = myRow.Item("number_of_old_passwords_that_cannot_be_used")
            Else
                Me._numberOfOldPasswordsThatCannotBeUsed = Me._absoluteNumberOfOldPasswordsThatCannotBeUsed
            End If
            myRow = Nothing
        Catch ex As Exception
            ' These defaults differ from the field initialisers: reminder days become 5 rather
            ' than 0, and history depth becomes 12 rather than 0.
            Me._minimumLength = 5
            Me._minimumSpecialCharacters = 0
            Me._minimumUpperCase = 0
            Me._minimum_numbers = 0
            Me._expirationInDays = 0
            Me._alertUserBeforePasswordExpires = False
            Me._numberDaysAlertUserOfExpiration = 5
            Me._minimumNumberOfLetters = 0
            Me._enableSpecialCharacters = True
            Me._numberOfOldPasswordsThatCannotBeUsed = Me._absoluteNumberOfOldPasswordsThatCannotBeUsed
        End Try
    End Sub

    ''' <summary>
    ''' Uses the caller's database info DataSet when given, or else calls pdo_ref.getDBInfo
    ''' late-bound. The acm_data_value text of the first row is parsed as XML into a DataSet, which
    ''' the DataSet constructor turns into rules. No rows or an empty value leaves the parameterless
    ''' defaults. Any exception returns whatever return_value holds at that point, which is still
    ''' the defaults, because the rule constructor handles its own failures.
    ''' </summary>
    Public Function getPasswordRequirements(ByVal pdo_ref As Object, ByVal existing_dbinfo_dataset As DataSet) As passwordRequirements
        Dim return_value As New passwordRequirements
        Dim localdbinfo_dataset As DataSet
        Dim acm_data_value_dataset As DataSet

        Try
            If existing_dbinfo_dataset Is Nothing Then
                localdbinfo_dataset = pdo_ref.getDBInfo
            Else
                localdbinfo_dataset = existing_dbinfo_dataset
            End If
            If localdbinfo_dataset.Tables(0).Rows.Count > 0 Then
                Dim myDbInfoRow As DataRow = localdbinfo_dataset.Tables(0).Rows(0)
                If myDbInfoRow.Item("acm_data_value") <> "" Then
                    acm_data_value_dataset = New DataSet
                    acm_data_value_dataset.ReadXml(New IO.StringReader(myDbInfoRow.Item("acm_data_value")))
                    return_value = New passwordRequirements(acm_data_value_dataset)
                End If
                myDbInfoRow = Nothing
            End If
            Return return_value
        Catch ex As Exception
            Return return_value
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when the history-depth rule is above zero and one of the newest stored
    ''' passwords equals the candidate exactly. The agent row's data_value XML must contain a
    ''' password_history table. Any failure, such as no agent row, bad XML or a missing column, is
    ''' swallowed and gives False.
    ''' </summary>
    Public Function doesAgentPasswordMatchPreviousPassword(ByVal pdo_ref As Object, ByVal agent_uuid As String, ByVal intended_password As String) As Boolean
        Dim return_value As Boolean = False
        Try
            If Me._numberOfOldPasswordsThatCannotBeUsed > 0 Then
                Dim agent_ds As DataSet = pdo_ref.getBelmeMexAgent(agent_uuid)
                If agent_ds.Tables(0).Rows.Count > 0 Then
                    Dim password_history_dataset As DataSet = New DataSet
                    password_history_dataset.ReadXml(New IO.StringReader(agent_ds.Tables(0).Rows(0).Item("data_value").ToString()))
                    If password_history_dataset.Tables.Contains("password_history") Then

                        ' An empty filter selects every row, sorted newest first by gmt_event, so
                        ' the loop below sees the most recent passwords.
                        Dim password_history_row_array() As DataRow = password_history_dataset.Tables("password_history").Select("", "gmt_event desc")
                        ' Caps the comparison at the stored history length. With a depth of 12 and
                        ' 3 history rows, only those 3 are checked.
                        Dim element_ct As Integer = Me._numberOfOldPasswordsThatCannotBeUsed
                        If Me._numberOfOldPasswordsThatCannotBeUsed > password_history_row_array.Length Then
                            element_ct = password_history_row_array.Length
                        End If
                        For i = 0 To element_ct - 1
                            ' Plain string equality against the stored value, so matching depends
                            ' on history holding passwords in the same form as intended_password.
                            If password_history_row_array(i).Item("password") = intended_password Then
                                return_value = True
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return return_value
    End Function
    ''' <summary>
    ''' Rules-only check; the history check is skipped because pdo_ref stays Nothing.
    ''' </summary>
    Public Function doesPasswordFitRequirements(ByVal password_to_validate As String, ByRef return_string As String) As Boolean
        Return doesPasswordFitRequirementsAndCheckPreviousPasswords(password_to_validate, return_string)
    End Function
    ''' <summary>
    ''' Same checks plus the previous-password comparison for agent_uuid.
    ''' </summary>
    Public Function doesPasswordFitRequirementsANDPrevPassword(ByVal password_to_validate As String, ByRef return_string As String, ByRef pdo_ref As Object, ByVal agent_uuid As String) As Boolean
        Return doesPasswordFitRequirementsAndCheckPreviousPasswords(password_to_validate, return_string, pdo_ref, agent_uuid)
    End Function
    ''' <summary>
    ''' Runs every rule rather than stopping at the first failure, appending one translated line per
    ''' broken rule. A password that is both too short and has too few digits gets both lines. On
    ''' success return_string is left empty. A Nothing password throws on .Length.
    ''' </summary>
    Private Function doesPasswordFitRequirementsAndCheckPreviousPasswords(ByVal password_to_validate As String, ByRef return_string As String, Optional ByRef pdo_ref As Object = Nothing, Optional ByVal agent_uuid As String = "") As Boolean
        Dim return_value As Boolean = True
        Dim count As Integer = 0
        'Lots of logic because discontinues and more than one rule can be incorrect and you have to indicate this to the user
        return_string = ""
        If password_to_validate.Length > 20 Then
            return_value = False
            return_string = return_string & MultiLang.Translate(" - Password cannot be more than 20 characters") & Environment.NewLine
        End If

        If password_to_validate.Length < Me._minimumLength Then
            return_value = False
            return_string = return_string & MultiLang.TranslateFormat(" - Minimum character length of {0} not met", Me._minimumLength) & Environment.NewLine
        End If

        If Me._minimumNumberOfLetters > 0 Then
            count = 0
            For Each ch As Char In password_to_validate
                ' Counts only ASCII letters A to Z and a to z, so accented letters do not satisfy
                ' the letter minimum.
                If System.Text.RegularExpressions.Regex.IsMatch(ch, "[A-Za-z]") Then
                    count += 1
                End If
            Next
            If count < Me._minimumNumberOfLetters Then
                return_value = False
                return_string = return_string & MultiLang.TranslateFormat(" - Minimum letter(s) of {0} not met", Me._minimumNumberOfLetters) & Environment.NewLine
            End If

        End If
        ' Runs when a special minimum is set or specials are disabled. The ranges cover printable
        ' ASCII punctuation, which excludes space (32), digits and letters. When specials are
        ' disabled, any such character fails regardless of the minimum.
        If Me._minimumSpecialCharacters > 0 OrElse Not Me._enableSpecialCharacters Then
            count = 0
            For Each ch As Char In password_to_validate
                Select Case AscW(ch)
                    Case 33 To 47, 58 To 64, 91 To 96, 123 To 126 'special characters
                        count = count + 1
                End Select
            Next
            If Not Me._enableSpecialCharacters Then
                If count > 0 Then
                    return_value = False
                    return_string = return_string & MultiLang.Translate(" - CANNOT contain special characters") & Environment.NewLine
                End If
            ElseIf count < Me._minimumSpecialCharacters Then
                return_value = False
                return_string = return_string & MultiLang.TranslateFormat(" - Minimum special character(s) of {0} not met", Me._minimumSpecialCharacters) & Environment.NewLine
            End If
        End If

        'Single quotes, double quotes, less than sign, greater than sign, percent, backslash, space
        Dim disallow_string = Util.MultiLang.Translate(" - Password cannot contain: ")
        Dim disallow_yes_no As Boolean = False
        count = 0
        ' Always builds the full banned list for the message, with a space shown as (Spaces), each
        ' other character in single quotes, and " , " between items but not after the last. The
        ' line is appended only if at least one banned character is present. The characters other
        ' than space also fall in the special ranges above, so they count toward the special
        ' minimum yet still fail here.
        For Each disallowed_char In Me._disallowedSpecialCharacters
            If password_to_validate.Contains(disallowed_char) Then
                disallow_yes_no = True
            End If
            If disallowed_char = " " Then
                disallow_string += "(Spaces)"
            Else
                disallow_string += "'" + disallowed_char + "'"
            End If
            If count < _disallowedSpecialCharacters.Length - 1 Then
                disallow_string += " , "
            End If
            count += 1
        Next
        If disallow_yes_no Then
            return_value = False
            return_string = return_string & disallow_string & Environment.NewLine
        End If
        If Me._minimumUpperCase > 0 Then
            count = 0
            For Each ch As Char In password_to_validate
                ' Only ASCII A to Z count as uppercase.
                Select Case AscW(ch)
                    Case 65 To 90  'capital letters
                        count = count + 1
                End Select
            Next
            If count < Me._minimumUpperCase Then
                return_value = False
                return_string = return_string & MultiLang.TranslateFormat(" - Minimum uppercase character(s) of {0} not met", Me._minimumUpperCase) & Environment.NewLine
            End If
        End If
        If Me._minimum_numbers > 0 Then
            count = 0
            For Each ch As Char In password_to_validate
                ' Only ASCII 0 to 9 count as numeric.
                Select Case AscW(ch)
                    Case 48 To 57 'numbers
                        count = count + 1
                End Select
            Next
            If count < _minimum_numbers Then
                return_value = False
                return_string = return_string & MultiLang.TranslateFormat(" - Minimum numeric character(s) of {0} not met", Me._minimum_numbers) & Environment.NewLine
            End If
        End If
        ' The history check runs only through doesPasswordFitRequirementsANDPrevPassword. Without
        ' pdo_ref, agent_uuid is ignored.
        If Not pdo_ref Is Nothing Then
            If doesAgentPasswordMatchPreviousPassword(pdo_ref, agent_uuid, password_to_validate) Then
                return_value = False
                return_string = return_string & MultiLang.Translate(" - Password cannot match previous password") & Environment.NewLine
            End If
        End If
        ' The header line is prepended only on failure, so callers see it above the rule lines.
        If return_value = False Then
            return_string = MultiLang.Translate("The Password entered is invalid. ") & Environment.NewLine & return_string
        End If
        Return return_value
    End Function
    ''' <summary>
    ''' Builds a display list matching the validator's rules, except that the history-depth rule is
    ''' not mentioned. The banned-character line appears only when specials are enabled. When they
    ''' are disabled, a single "cannot contain special characters" line replaces it.
    ''' </summary>
    Public Function getPasswordReqList() As String
        Dim passwordRequirement As String = ""
        Dim count As Integer = 0
        passwordRequirement = passwordRequirement & MultiLang.Translate(" - Password cannot be more than 20 characters") & Environment.NewLine
        passwordRequirement = passwordRequirement & MultiLang.TranslateFormat(" - Minimum length of {0} character(s)", Me._minimumLength) & Environment.NewLine
        If Me._minimumNumberOfLetters > 0 Then
            passwordRequirement = passwordRequirement & MultiLang.TranslateFormat(" - Minimum of {0} letter(s)", Me._minimumNumberOfLetters) & Environment.NewLine
        End If
        If Me._minimumUpperCase > 0 Then
            passwordRequirement = passwordRequirement & MultiLang.TranslateFormat(" - Minimum of {0} uppercase letter(s)", Me._minimumUpperCase) & Environment.NewLine
        End If
        If Me._enableSpecialCharacters = True Then
            If Me._minimumSpecialCharacters > 0 Then
                passwordRequirement = passwordRequirement & MultiLang.TranslateFormat(" - Minimum of {0} special character(s)", Me._minimumSpecialCharacters) & Environment.NewLine
            End If
            passwordRequirement = passwordRequirement + "" + MultiLang.Translate(" - Password CANNOT contain: ")
            ' Each banned character is followed by one space, plus two more between items. A space
            ' itself is shown as "(Spaces) ".
            For Each disallowed_char In _disallowedSpecialCharacters
                If disallowed_char = " " Then
                    passwordRequirement = passwordRequirement + "" + "(Spaces) "
                Else
                    passwordRequirement = passwordRequirement + "" + disallowed_char + " "
                End If
                If count < _disallowedSpecialCharacters.Length - 1 Then
                    passwordRequirement = passwordRequirement + "" + "  "
                End If
                count += 1
            Next
            passwordRequirement = passwordRequirement & Environment.NewLine
        Else
            passwordRequirement = passwordRequirement & MultiLang.Translate(" - CANNOT contain special characters") & Environment.NewLine
        End If
        If Me._minimum_numbers > 0 Then
            passwordRequirement = passwordRequirement & MultiLang.TranslateFormat(" - Minimum of {0} numeric character(s)", Me._minimum_numbers) & Environment.NewLine
        End If
        Return passwordRequirement
    End Function
    ''' <summary>
    ''' Returns False when expiration is off. Otherwise it parses both strings with Date.Parse and
    ''' adds expiration_in_days to the last update. The password has expired only if that moment is
    ''' strictly before the server time. With 30 days, an update 31 days earlier is expired, while
    ''' exactly 30 days is not. Unparseable input throws to the caller.
    ''' </summary>
    Public Function isPasswordExpired(ByVal password_last_update_string As String, ByVal current_server_time As String) As Boolean
        Dim password_has_expired As Boolean = False
        If Me._expirationInDays > 0 Then
            Dim password_last_update As Date = Date.Parse(password_last_update_string)
            Dim password_expiration As Date = password_last_update.AddDays(Me._expirationInDays)
            Dim current_time As Date = Date.Parse(current_server_time)
            If DateTime.Compare(password_expiration, current_time) < 0 Then
                password_has_expired = True
            Else
                'password is not expired
            End If
        Else
            'password expiration is not enabled, so the password will not expire
        End If
        Return password_has_expired
    End Function
    ''' <summary>
    ''' Returns -100 when expiration is off. Otherwise DateDiff counts calendar-day boundaries from
    ''' the server time to the expiry. With 30 days and an update 25 days earlier it gives 5, and
    ''' after expiry the result is negative. The Long is narrowed to Integer on return.
    ''' </summary>
    Public Function daysBeforePasswordExpires(ByVal password_last_update_string As String, ByVal current_server_time As String) As Integer
        Dim days_before_expiration As Long = -100
        If Me._expirationInDays > 0 Then
            Dim password_last_update As Date = Date.Parse(password_last_update_string)
            Dim password_expiration As Date = password_last_update.AddDays(Me._expirationInDays)
            Dim current_time As Date = Date.Parse(current_server_time)
            days_before_expiration = DateDiff("d", current_time, password_expiration)
        Else
            'password expiration is not enabled, so the password will not expire
        End If
        Return days_before_expiration
    End Function
    Public Function isPasswordExpirationSet() As Boolean
        Dim expiration_is_set As Boolean = False
        If Me._expirationInDays > 0 Then
            expiration_is_set = True
        Else
            'password expiration is not enabled, so the password will not expire
        End If
        Return expiration_is_set
    End Function
    ''' <summary>
    ''' Produces one table whose column names match what the DataSet constructor reads, so the
    ''' output can be stored and loaded back. The columns are untyped, so values are held as
    ''' strings. Any exception returns Nothing rather than a partial DataSet.
    ''' </summary>
    Public Function generateDataset() As DataSet
        Dim return_value As DataSet
        Try
            'Create a DataSet
            return_value = New DataSet("password_requirements")
            return_value.Tables.Add("requirements")


            'Add columns, specifying a name and type for each.
            'If you did not specify a column name, it would be named Column0, Column1, etc.
            'If you specified a name but did not specify a type, it would be the System.String by default.
            return_value.Tables(0).Columns.Add("minimum_length")
            return_value.Tables(0).Columns.Add("minimum_special_characters")
            return_value.Tables(0).Columns.Add("minimum_upper_case")
            return_value.Tables(0).Columns.Add("minimum_numbers")
            return_value.Tables(0).Columns.Add("enable_previous_passwords")
            return_value.Tables(0).Columns.Add("expiration_in_days")
            return_value.Tables(0).Columns.Add("alert_user_before_password_expires")
            return_value.Tables(0).Columns.Add("number_days_alert_user_of_expiration")
            return_value.Tables(0).Columns.Add("minimum_number_of_letters")
            return_value.Tables(0).Columns.Add("enable_special_characters")
            return_value.Tables(0).Columns.Add("number_of_old_passwords_that_cannot_be_used")
            return_value.AcceptChanges()


            ' The new row belongs to the table only after Rows.Add below. The final AcceptChanges
            ' then marks it unchanged.
            Dim password_requirements_row As DataRow = return_value.Tables(0).NewRow()

            password_requirements_row("minimum_length") = Me._minimumLength
            password_requirements_row("minimum_special_characters") = Me._minimumSpecialCharacters
            password_requirements_row("minimum_upper_case") = Me._minimumUpperCase
            password_requirements_row("minimum_numbers") = Me._minimum_numbers
            password_requirements_row("expiration_in_days") = Me._expirationInDays
            If (Me._alertUserBeforePasswordExpires = True) Then
                ' Written as 1 or 0 so the constructor's comparison with CInt(0) and its Boolean
                ' conversion read it back correctly.
                password_requirements_row("alert_user_before_password_expires") = CInt(1)

            Else
                password_requirements_row("alert_user_before_password_expires") = CInt(0)
            End If
            password_requirements_row("number_days_alert_user_of_expiration") = Me._numberDaysAlertUserOfExpiration
            password_requirements_row("minimum_number_of_letters") = Me._minimumNumberOfLetters
            If (Me._enableSpecialCharacters = True) Then
                password_requirements_row("enable_special_characters") = CInt(1)
            Else
                password_requirements_row("enable_special_characters") = CInt(0)
            End If
            password_requirements_row("number_of_old_passwords_that_cannot_be_used") = Me._numberOfOldPasswordsThatCannotBeUsed


            return_value.Tables(0).Rows.Add(password_requirements_row)
            return_value.AcceptChanges()
        Catch exc As Exception
            return_value = Nothing
        End Try
        Return return_value
    End Function

End Class

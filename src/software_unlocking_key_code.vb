''' <summary>
''' Builds and checks unlock keys laid out as four digits, "#", four digits, then eight digits that
''' must equal the product of the two four-digit numbers. generate_valid_unlocking_key_code draws
''' two factors, writes the key and records a timestamp text in random_key_seed.
''' check_if_software_is_unlocked calls it, tests the result with is_valid_unlocking_key_code,
''' stores a passing key in unlocking_key_code and composes a full or demo message ending with that
''' timestamp.
''' </summary>
Public Class software_unlocking_key_code

    Private unlocking_key_code As String = "4690#580127206690"
    Private random_key_seed As String
    Private is_unlocked As Boolean = False

    Private thank_you_message As String = "Thank you for registering this software. " + _
    "Your continued support promotes good development. All restrictions have been removed " + _
    "and you can use this product as the full version."

    Private unregistered_message As String = "Unfortunately the key you've entered is not valid. " + _
    "This software will run as the demo version. Please contact the developer if you'd like to " + _
    "purchase a working serial number."

    Private message_for_hackers As String = "Please don't steal this software. A lot of hard work " + _
    "has been invested to make this product useful. We all know it's easy to intercept .NET " + _
    "intermediate language. Don't do it!"

    '========================================================================================================================
    Private Function is_valid_unlocking_key_code(ByVal unlocking_key_code_to_test) As Boolean

        Dim multipler As Integer
        Dim multiplicand As Integer
        Dim unlocking_key_code__8_chars As Integer
        Dim trimmed_key_code As String = Trim(unlocking_key_code_to_test)

        ' Example: 1234 × 5678 = 7006652, so "1234#567807006652" has 4 + 1 + 4 + 8 = 17 characters
        ' and passes the length check, the separator check and the product test.
        If Len(trimmed_key_code) <> 17 Then Return False
        ' InStr is 1-based and reports the first "#", so the separator must come right after
        ' exactly four leading characters.
        If InStr(trimmed_key_code, "#") <> 5 Then Return False

        Dim multipler_as_string As String = Left$(trimmed_key_code, 4)
        Dim multiplicand_as_string As String = Mid$(trimmed_key_code, 6, 4)
        Dim code_as_string As String = Right$(trimmed_key_code, 8)
        ' Val reads leading digits and yields 0 when there are none. Factors up to 9999 give
        ' products no larger than 99,980,001, which still fits in an Integer.
        unlocking_key_code__8_chars = CInt(Val(code_as_string))
        multiplicand = CInt(Val(multiplicand_as_string))
        multipler = CInt(Val(multipler_as_string))

        If unlocking_key_code__8_chars <> multipler * multiplicand Then Return False

        Return True

    End Function
    '========================================================================================================================
    Private Function generate_valid_unlocking_key_code() As String

        Dim unlocking_key_code_as_string As String
        Dim day_of_month As String = Left$(DateString, 4)
        Dim month_of_year As String = Mid$(DateString, 6, 2)
        Dim year As String = Right$(DateString, 2)
        Dim hour As String = Left$(TimeString, 2)
        Dim minutes As String = Mid$(TimeString, 4, 2)
        Dim seconds As String = Right$(TimeString, 2)
        ' Slices of the current DateString and TimeString are joined here, and
        ' check_if_software_is_unlocked later appends this text to its message as a timestamp.
        random_key_seed = day_of_month + month_of_year + year + hour + minutes + seconds

        ' Rnd() returns a value below 1, so each factor lies from 3333 to 6666. The product
        ' therefore lies from 11,108,889 to 44,435,556 and always has eight digits.
        Dim multipler As Integer = 3333 + CInt(Math.Round(Rnd() * 3333, 0))
        Dim multiplicand As Integer = 3333 + CInt(Math.Round(Rnd() * 3333, 0))
        Dim temp_code As Integer = multipler * multiplicand
        ' Left-padding keeps each field fixed-width, so the key always matches the 17-character
        ' layout that the validator slices by position.
        Dim multipler_as_string As String = Right$("0000" + CStr(multipler), 4)
        Dim multiplicand_as_string As String = Right$("0000" + CStr(multiplicand), 4)
        Dim temp_code_as_string As String = Right$("00000000" + CStr(temp_code), 8)

        unlocking_key_code_as_string = multipler_as_string + "#" + multiplicand_as_string + temp_code_as_string

        Return unlocking_key_code_as_string

    End Function
    '========================================================================================================================
    Public Sub check_if_software_is_unlocked()

        Dim temp As String = "Full version! " + Trim(thank_you_message)
        Dim purchase_version_message As String
        Dim restricted_version_mesage As String = "Demo version! " + Trim(unregistered_message)
        Dim just_generated_a_unlocking_key_code_variable As String = generate_valid_unlocking_key_code()


        If is_valid_unlocking_key_code(just_generated_a_unlocking_key_code_variable) Then
            ' A key that passes replaces the value held in the unlocking_key_code field.
            unlocking_key_code = just_generated_a_unlocking_key_code_variable
            purchase_version_message = temp
        Else
            purchase_version_message = restricted_version_mesage
        End If
        ' random_key_seed was filled by the generator call above, so this suffix reflects the time
        ' that key was made.
        purchase_version_message = purchase_version_message + " Timestamped: " + random_key_seed + "."

    End Sub
    '========================================================================================================================
End Class

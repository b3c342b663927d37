''' <summary>
''' Resolves placeholder tokens in path strings to real folders, and turns keyboard scan codes into
''' display captions. The caption table is module-level state that Init_UtilModule fills and
''' Util_GetKeyboardCaption reads. Init_UtilModule must run before any lookup, or every caption
''' comes back Nothing. GetAbsolutePath does not touch the table.
''' </summary>
Module Util_Module
    ''' <summary>
    ''' Indexed by keyboard scan code. Captions stay Nothing until Init_UtilModule runs.
    ''' </summary>
    Private KeyCode_Caption(255) As String

    ''' <summary>
    ''' Tokens are replaced one after another, and every occurrence of each is replaced. For
    ''' example, "{appexe}\data.ini" becomes the application directory followed by "\data.ini". Text
    ''' without a known token comes back unchanged.
    ''' </summary>
    Public Function GetAbsolutePath(ByVal RelativePath As String) As String
        Dim res As String = RelativePath
        ' Start 1 keeps the whole string, Count -1 replaces every occurrence, and
        ' CompareMethod.Text makes the token match ignore case.
        res = Replace(res, "{AppEXE}", My.Application.Info.DirectoryPath, 1, -1, CompareMethod.Text)
        res = Replace(res, "{MyDocuments}", Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), 1, -1, CompareMethod.Text)
        res = Replace(res, "{ApplicationData}", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), 1, -1, CompareMethod.Text)
        res = Replace(res, "{CommonApplicationData}", Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), 1, -1, CompareMethod.Text)
        res = Replace(res, "{LocalApplicationData}", Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), 1, -1, CompareMethod.Text)
        res = Replace(res, "{Sys}", Environment.GetFolderPath(Environment.SpecialFolder.System), 1, -1, CompareMethod.Text)
        Return res
    End Function

    ''' <summary>
    ''' Extended keys use codes above &amp;H80, so numpad 9 (&amp;H49) and Page Up (&amp;HC9) don't
    ''' collide.
    ''' </summary>
    Public Sub Init_UtilModule()
        ' Each line writes a fixed slot, so calling this twice gives the same table. A code that
        ' is not listed keeps Nothing.
        KeyCode_Caption(1) = "Escape"
        KeyCode_Caption(&HE) = "BackSpace"
        KeyCode_Caption(&HF) = "Tab"
        KeyCode_Caption(&H1C) = "Enter"
        ' The navigation keys use the extended range from &HC7 to &HD3, which is why they sit
        ' above the F-keys.
        KeyCode_Caption(&HC9) = "Page Up"
        KeyCode_Caption(&HD1) = "Page Down"
        KeyCode_Caption(&HCF) = "End"
        KeyCode_Caption(&HC7) = "Home"
        KeyCode_Caption(&HCB) = "Left arrow"
        KeyCode_Caption(&HC8) = "Up arrow"
        KeyCode_Caption(&HCD) = "Right arrow"
        KeyCode_Caption(&HD0) = "Down Arrow"
        KeyCode_Caption(&HD2) = "Insert"
        KeyCode_Caption(&HD3) = "Delete"
        KeyCode_Caption(&H3B) = "F1"
        KeyCode_Caption(&H3C) = "F2"
        KeyCode_Caption(&H3D) = "F3"
        KeyCode_Caption(&H3E) = "F4"
        KeyCode_Caption(&H3F) = "F5"
        KeyCode_Caption(&H40) = "F6"
        KeyCode_Caption(&H41) = "F7"
        KeyCode_Caption(&H42) = "F8"
        KeyCode_Caption(&H43) = "F9"
        KeyCode_Caption(&H44) = "F10"
        ' F11 and F12 do not follow F10 (&H44); they sit at &H57 and &H58.
        KeyCode_Caption(&H57) = "F11"
        KeyCode_Caption(&H58) = "F12"
        'Numeric part
        KeyCode_Caption(&HB) = "0"
        ' The digit row runs from "1" at &H2 to "9" at &HA, then "0" at &HB, so "0" comes after
        ' "9" rather than before "1".
        KeyCode_Caption(&H2) = "1"
        KeyCode_Caption(&H3) = "2"
        KeyCode_Caption(&H4) = "3"
        KeyCode_Caption(&H5) = "4"
        KeyCode_Caption(&H6) = "5"
        KeyCode_Caption(&H7) = "6"
        KeyCode_Caption(&H8) = "7"
        KeyCode_Caption(&H9) = "8"
        KeyCode_Caption(&HA) = "9"
        KeyCode_Caption(&HC) = "-"
        KeyCode_Caption(&HD) = "="
        'Numpad
        KeyCode_Caption(&H52) = "numpad 0"
        KeyCode_Caption(&H4F) = "numpad 1"
        KeyCode_Caption(&H50) = "numpad 2"
        KeyCode_Caption(&H51) = "numpad 3"
        KeyCode_Caption(&H4B) = "numpad 4"
        KeyCode_Caption(&H4C) = "numpad 5"
        KeyCode_Caption(&H4D) = "numpad 6"
        KeyCode_Caption(&H47) = "numpad 7"
        KeyCode_Caption(&H48) = "numpad 8"
        KeyCode_Caption(&H49) = "numpad 9"
        ' The main row and the numpad share some captions, such as "-" and ".", so a caption alone
        ' does not identify a key.
        KeyCode_Caption(&H37) = "*"
        KeyCode_Caption(&H4E) = "+"
        KeyCode_Caption(&H4A) = "-"
        ' Numpad "/" uses the extended code &HB5, while main-row "/" is &H35 further down.
        KeyCode_Caption(&HB5) = "/"
        KeyCode_Caption(&H53) = "."

        'alfabet
        KeyCode_Caption(&H10) = "Q"
        ' Letters follow the physical rows (Q W E R T Y, then A S D F, then Z X C V) rather than
        ' alphabetical order.
        KeyCode_Caption(&H11) = "W"
        KeyCode_Caption(&H12) = "E"
        KeyCode_Caption(&H13) = "R"
        KeyCode_Caption(&H14) = "T"
        KeyCode_Caption(&H15) = "Y"
        KeyCode_Caption(&H16) = "U"
        KeyCode_Caption(&H17) = "I"
        KeyCode_Caption(&H18) = "O"
        KeyCode_Caption(&H19) = "P"
        KeyCode_Caption(&H1E) = "A"
        KeyCode_Caption(&H1F) = "S"
        KeyCode_Caption(&H20) = "D"
        KeyCode_Caption(&H21) = "F"
        KeyCode_Caption(&H22) = "G"
        KeyCode_Caption(&H23) = "H"
        KeyCode_Caption(&H24) = "J"
        KeyCode_Caption(&H25) = "K"
        KeyCode_Caption(&H26) = "L"
        KeyCode_Caption(&H2C) = "Z"
        KeyCode_Caption(&H2D) = "X"
        KeyCode_Caption(&H2E) = "C"
        KeyCode_Caption(&H2F) = "V"
        KeyCode_Caption(&H30) = "B"
        KeyCode_Caption(&H31) = "N"
        KeyCode_Caption(&H32) = "M"
        KeyCode_Caption(&H1A) = "["
        KeyCode_Caption(&H1B) = "]"
        KeyCode_Caption(&H27) = ";"
        KeyCode_Caption(&H28) = "'"
        KeyCode_Caption(&H2B) = "\"
        KeyCode_Caption(&H33) = ","
        KeyCode_Caption(&H34) = "."
        KeyCode_Caption(&H35) = "/"
    End Sub

    ''' <summary>
    ''' A code outside 0 to 255 gives "". A code with no mapping gives Nothing.
    ''' </summary>
    Public Function Util_GetKeyboardCaption(ByVal KeyN As Integer) As String
        Try
            ' An index below 0 or above 255 raises an IndexOutOfRangeException, which the Catch
            ' below handles.
            Return KeyCode_Caption(KeyN)
        Catch ex As Exception
            ' Callers can tell an out-of-range code (empty string) from an unmapped code
            ' (Nothing).
            Return ""
        End Try
    End Function


End Module

Imports System.Text

Partial Module modCommonVar

    ' ===========================================================================
    '                  VERIFYING WHETHER STRING HAS VARIOUS CHARS
    ' ===========================================================================


#Region "VERIFYING WHETHER STRING HAS VARIOUS CHARS"
    ''' <summary>
    ''' Tries each character of vstrCharList in turn and stops at the first one found. An empty list
    ''' returns False. vstrCharList must not be Nothing, because For Each over Nothing throws.
    ''' </summary>
    Friend Function HasChar(ByVal vstrText As String, ByVal vstrCharList As String) As Boolean
        '       RETURNS True IF vstrText CONTAINS ANY char IN vstrCharList (EX: True IF vstrText = "ADGJK" AND vstrCharList = "BAT")
        '       CALLED BY:       userdefined functions

        ' *** VAR ***
        Dim chrCurChar As Char

        ' *** END VAR ***

        HasChar = False
        For Each chrCurChar In vstrCharList
            'cannot use xbasic strincludes(), since with Basic switching Microsoft compiler is consistent: 
            'if Instr(istr, subistr) hasChar True, else false
            If InStr(vstrText, chrCurChar) > 0 Then
                HasChar = True
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Each character becomes the character whose Unicode code equals its ANSI code from Asc. ASCII
    ''' text is unchanged, and other characters depend on the system code page.
    ''' </summary>
    Friend Function ChrWOfAscO(ByVal vstrChars As String) As String
        '       RETURNS FROM EACH CHARACTER OF vstrChars A VB.Net char (UNICODE)
        '       CONVERTED USING "ASC" WITH UNICODE CHARACTERS

        ' *** VAR ***
        Dim sbdResult As StringBuilder
        Dim chrCurChar As Char

        ' *** END VAR ***

        If vstrChars Is Nothing Then
            ' Nothing stays Nothing rather than becoming "", so callers can still tell the two
            ' apart.
            ChrWOfAscO = Nothing
            Exit Function
        End If
        If vstrChars = "" Then
            ChrWOfAscO = ""
            Exit Function
        End If

        sbdResult = New StringBuilder
        For Each chrCurChar In vstrChars
            sbdResult.Append(ChrW(AscO(chrCurChar)))
        Next
        ChrWOfAscO = sbdResult.ToString()
    End Function
#End Region


    ' ===========================================================================
    '                           NUMERICAL COMPARISONS
    ' ===========================================================================


#Region "NUMERICAL COMPARISONS"
    ''' <summary>
    ''' VB converts True to -1 and False to 0, so True compares as less than False. Example:
    ''' NumComp(True, False) = -1 and NumComp(False, True) = 1, so a sort on this result puts True
    ''' values first.
    ''' </summary>
    Friend Function NumComp(ByVal vblnBool1 As Boolean, ByVal vblnBool2 As Boolean) As Integer
        '       WAS TRUE BASIC FUNCTION: Function Comp (Num1 as double,Num2 as double) binary
        '       RETURNS 0 IF Num1=Num2, -1 IF Num1 < Num2 (i.e.: Num1 ahead of Num2), 1 IF Num1> Num2
        '       BE CAREFUL TO COMPARE PROPERLY THE ORDER OF Num1, Num2 WHEN CALLING!
        '       PHILOSOPHY: in two-numbers ordering 2 is "smaller" then 5 because it is "first"
        '       (this is obvious for 5-numbers ordering)

        ' *** VAR ***
        Dim intNum1 As Integer
        Dim intNum2 As Integer
        ' *** END VAR ***


        intNum1 = vblnBool1
        intNum2 = vblnBool2
        If intNum1 < intNum2 Then NumComp = -1 : Exit Function
        If intNum1 > intNum2 Then NumComp = 1 : Exit Function
        If intNum1 = intNum2 Then NumComp = 0 : Exit Function
    End Function
    Friend Function NumComp(ByVal vshoShort1 As Short, ByVal vshoShort2 As Short) As Integer
        '       WAS TRUE BASIC FUNCTION: Function Comp (Num1 as double,Num2 as double) binary
        '       RETURNS 0 IF Num1=Num2, -1 IF Num1 < Num2 (i.e.: Num1 ahead of Num2), 1 IF Num1> Num2
        '       BE CAREFUL TO COMPARE PROPERLY THE ORDER OF Num1, Num2 WHEN CALLING!
        '       PHILOSOPHY: in two-numbers ordering 2 is "smaller" then 5 because it is "first"
        '       (this is obvious for 5-numbers ordering)

        ' *** VAR ***
        ' *** END VAR ***


        If vshoShort1 < vshoShort2 Then NumComp = -1 : Exit Function
        If vshoShort1 > vshoShort2 Then NumComp = 1 : Exit Function
        If vshoShort1 = vshoShort2 Then NumComp = 0 : Exit Function
    End Function
    ''' <summary>
    ''' The result comes from direct comparisons, not from subtracting, so extreme pairs such as
    ''' Integer.MinValue against 1 cannot overflow.
    ''' </summary>
    Friend Function NumComp(ByVal vintInteger1 As Integer, ByVal vintInteger2 As Integer) As Integer
        '       WAS TRUE BASIC FUNCTION: Function Comp (Num1 as double,Num2 as double) binary
        '       RETURNS 0 IF Num1=Num2, -1 IF Num1 < Num2 (i.e.: Num1 ahead of Num2), 1 IF Num1> Num2
        '       BE CAREFUL TO COMPARE PROPERLY THE ORDER OF Num1, Num2 WHEN CALLING!
        '       PHILOSOPHY: in two-numbers ordering 2 is "smaller" then 5 because it is "first"
        '       (this is obvious for 5-numbers ordering)

        ' *** VAR ***
        ' *** END VAR ***


        If vintInteger1 < vintInteger2 Then NumComp = -1 : Exit Function
        If vintInteger1 > vintInteger2 Then NumComp = 1 : Exit Function
        If vintInteger1 = vintInteger2 Then NumComp = 0 : Exit Function
    End Function
    Friend Function NumComp(ByVal vlngLong1 As Long, ByVal vlngLong2 As Long) As Integer
        '       WAS TRUE BASIC FUNCTION: Function Comp (Num1 as double,Num2 as double) binary
        '       RETURNS 0 IF Num1=Num2, -1 IF Num1 < Num2 (i.e.: Num1 ahead of Num2), 1 IF Num1> Num2
        '       BE CAREFUL TO COMPARE PROPERLY THE ORDER OF Num1, Num2 WHEN CALLING!
        '       PHILOSOPHY: in two-numbers ordering 2 is "smaller" then 5 because it is "first"
        '       (this is obvious for 5-numbers ordering)

        ' *** VAR ***
        ' *** END VAR ***


        If vlngLong1 < vlngLong2 Then NumComp = -1 : Exit Function
        If vlngLong1 > vlngLong2 Then NumComp = 1 : Exit Function
        If vlngLong1 = vlngLong2 Then NumComp = 0 : Exit Function
    End Function
    ''' <summary>
    ''' As with the Double overload, a NaN argument falls through all three tests and the result is
    ''' 0.
    ''' </summary>
    Friend Function NumComp(ByVal vsngSingle1 As Single, ByVal vsngSingle2 As Single) As Integer
        '       WAS TRUE BASIC FUNCTION: Function Comp (Num1 as double,Num2 as double) binary
        '       RETURNS 0 IF Num1=Num2, -1 IF Num1 < Num2 (i.e.: Num1 ahead of Num2), 1 IF Num1> Num2
        '       BE CAREFUL TO COMPARE PROPERLY THE ORDER OF Num1, Num2 WHEN CALLING!
        '       PHILOSOPHY: in two-numbers ordering 2 is "smaller" then 5 because it is "first"
        '       (this is obvious for 5-numbers ordering)

        ' *** VAR ***
        ' *** END VAR ***



        If vsngSingle1 < vsngSingle2 Then NumComp = -1 : Exit Function
        If vsngSingle1 > vsngSingle2 Then NumComp = 1 : Exit Function
        If vsngSingle1 = vsngSingle2 Then NumComp = 0 : Exit Function
    End Function
    ''' <summary>
    ''' If either value is NaN, none of the three tests holds and nothing is assigned, so the
    ''' function returns 0 and NaN compares equal to every number.
    ''' </summary>
    Friend Function NumComp(ByVal vdblDouble1 As Double, ByVal vdblDouble2 As Double) As Integer
        '       WAS TRUE BASIC FUNCTION: Function Comp (Num1 as Double,Num2 as Double) binary
        '       RETURNS 0 IF Num1=Num2, -1 IF Num1 < Num2 (i.e.: Num1 ahead of Num2), 1 IF Num1> Num2
        '       BE CAREFUL TO COMPARE PROPERLY THE ORDER OF Num1, Num2 WHEN CALLING!
        '       PHILOSOPHY: in two-numbers ordering 2 is "smaller" then 5 because it is "first"
        '       (this is obvious for 5-numbers ordering)

        ' *** VAR ***
        ' *** END VAR ***



        If vdblDouble1 < vdblDouble2 Then NumComp = -1 : Exit Function
        If vdblDouble1 > vdblDouble2 Then NumComp = 1 : Exit Function
        If vdblDouble1 = vdblDouble2 Then NumComp = 0 : Exit Function
    End Function
    ''' <summary>
    ''' DateTime comparison looks only at the ticks, not at Kind, so a local and a UTC value with
    ''' the same clock reading compare equal.
    ''' </summary>
    Friend Function NumComp(ByVal vdtmDate1 As DateTime, ByVal vdtmDate2 As DateTime) As Integer
        '       WAS TRUE BASIC FUNCTION: Function Comp (Num1 as double,Num2 as double) binary
        '       RETURNS 0 IF Num1=Num2, -1 IF Num1 < Num2 (i.e.: Num1 ahead of Num2), 1 IF Num1> Num2
        '       BE CAREFUL TO COMPARE PROPERLY THE ORDER OF Num1, Num2 WHEN CALLING!
        '       PHILOSOPHY: in two-numbers ordering 2 is "smaller" then 5 because it is "first"
        '       (this is obvious for 5-numbers ordering)

        ' *** VAR ***
        ' *** END VAR ***


        If vdtmDate1 < vdtmDate2 Then NumComp = -1 : Exit Function
        If vdtmDate1 > vdtmDate2 Then NumComp = 1 : Exit Function
        If vdtmDate1 = vdtmDate2 Then NumComp = 0 : Exit Function
    End Function

#End Region


    ' ===========================================================================
    '                               STRING HANDLING
    ' ===========================================================================


#Region "STRING HANDLING"
    ''' <summary>
    ''' Both Nothing and "" give "", never Nothing. Replacement is binary and case-sensitive and
    ''' runs left to right without overlap, so SReplace("aaa", "aa", "b") gives "ba". An empty
    ''' vstrFind leaves the text unchanged.
    ''' </summary>
    Friend Function SReplace(ByVal vstrExpression As String, ByVal vstrFind As String, ByVal vstrReplacement As String) As _
     String
        'WAS TRUE BASIC STRING FUNCTION: Function Istrreplace(IStr as string, CurStr as string, NewStr as string) binary
        '       REPLACES ALL OCCURRENCES OF vstrFind WITH vstrReplacement

        SReplace = If( _
          (String.IsNullOrEmpty(vstrExpression)), _
          "", _
          Replace(vstrExpression, vstrFind, vstrReplacement, 1, -1, CompareMethod.Binary))
    End Function
#End Region


#Region "FONT HANDLING"

    ''' <summary>
    ''' The fallback uses the generic sans-serif family and keeps the prototype's size, unit and
    ''' character set. prototype must not be Nothing, because the fallback reads its properties and
    ''' would throw from inside the handler. The caller owns the returned Font and must dispose it.
    ''' </summary>
    Friend Function NewSecureFont(prototype As System.Drawing.Font, ByVal newStyle As System.Drawing.FontStyle) As _
     System.Drawing.Font
        'creates a new font (omonur to Font.New(prototype, newstyle) from prototype, avoiding "stack depth" errors

        Try
            Return New System.Drawing.Font(prototype, newStyle)
        Catch ex As Exception
            Return New System.Drawing.Font( _
             System.Drawing.FontFamily.GenericSansSerif, prototype.Size, newStyle, prototype.Unit, prototype.GdiCharSet)
        End Try
    End Function
    ''' <summary>
    ''' The fallback changes only the family, so an invalid emSize (zero, negative or infinite)
    ''' fails again in the handler and the exception reaches the caller.
    ''' </summary>
    Friend Function NewSecureFont(ByVal familyName As String, ByVal emSize As Single) As System.Drawing.Font
        'creates a new font(omonur to Font.New(familyName as String, emSize as single) avoiding "stack depth" errors

        Try
            Return New System.Drawing.Font(familyName, emSize)
        Catch ex As Exception
            Return New System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, emSize)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as the overload above: only the family changes in the fallback, and style and
    ''' emSize are passed on unchanged.
    ''' </summary>
    Friend Function NewSecureFont(ByVal familyName As String, ByVal emSize As Single, _
     ByVal style As System.Drawing.FontStyle) As System.Drawing.Font
        'creates a new font (omonur to Font.New(familyName as String, emSize as single, style as System.Drawing.FontStyle) 
        'avoiding "stack depth" errors

        Try
            Return New System.Drawing.Font(familyName, emSize, style)
        Catch ex As Exception
            Return New System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, emSize, style)
        End Try
    End Function
    Friend Function NewSecureFont(ByVal familyName As String, ByVal emSize As Single, _
     ByVal Style As System.Drawing.FontStyle, _
     ByVal unit As System.Drawing.GraphicsUnit) As System.Drawing.Font
        'creates a new font (omonur to Font.New(familyName as String, emSize as single, style as System.Drawing.FontStyle, unit as System.Drawing.GraphicsUnit)
        'avoiding "stack depth" errors

        Try
            Return New System.Drawing.Font(familyName, emSize, Style, unit)
        Catch ex As Exception
            Return New System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, emSize, Style, unit)
        End Try
    End Function
    ''' <summary>
    ''' The fallback keeps gdiCharSet, so only a failure tied to the family name is absorbed here.
    ''' </summary>
    Friend Function NewSecureFont(ByVal familyName As String, ByVal emSize As Single, _
     ByVal Style As System.Drawing.FontStyle, ByVal unit As System.Drawing.GraphicsUnit, _
     ByVal gdiCharSet As Byte) As System.Drawing.Font
        'creates a new font (omonur to Font.New(familyName as String, emSize as single, style as System.Drawing.FontStyle, unit as System.Drawing.GraphicsUnit, gdiCharSet as Byte)
        'avoiding "stack depth" errors

        Try
            Return New System.Drawing.Font(familyName, emSize, Style, unit, gdiCharSet)
        Catch ex As Exception
            Return New System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, emSize, Style, unit, gdiCharSet)
        End Try
    End Function
    Friend Function NewSecureFont(ByVal familyName As String, ByVal emSize As Single, _
     ByVal Style As System.Drawing.FontStyle, ByVal unit As System.Drawing.GraphicsUnit, _
     ByVal gdiCharSet As Byte, ByVal gdiVerticalFont As Boolean) As System.Drawing.Font
        'creates a new font (omonur to Font.New(familyName as String, emSize as single, style as System.Drawing.FontStyle, unit as System.Drawing.GraphicsUnit, gdiCharSet as Byte, gdiVerticalFont as boolean)
        'avoiding "stack depth" errors

        Try
            Return New System.Drawing.Font(familyName, emSize, Style, unit, gdiCharSet, gdiVerticalFont)
        Catch ex As Exception
            Return New System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, emSize, Style, unit, gdiCharSet, gdiVerticalFont)
        End Try
    End Function
#End Region


End Module

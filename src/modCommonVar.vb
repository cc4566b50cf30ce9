Option Explicit On
Option Compare Binary
Option Strict On

''' <summary>
''' Rule for the whole module: Cult* functions read and write text in the current culture and are
''' meant for display. Data* functions go through Str and Val, which always use "." as the decimal
''' point whatever the culture, and are meant for stored text. Text written by a DataStr overload
''' should be read back with the matching Data* function, never with a Cult* one.
''' </summary>
Module modCommonVar

    ' ===========================================================================
    '                                   CULTURALS
    ' ===========================================================================


#Region "CULTURALS"
    ''' <summary>
    ''' This is the default separator for NextStr, so changing it changes how every caller that
    ''' relies on the default splits its text.
    ''' </summary>
    Friend Const gstrNUM_SEP As String = "/"
    Friend Const gstrNUM_SEP_VT2 As String = "/"
    Friend Const gstrNUM_SEP_0 As String = vbNullChar 'do not change to something else!!!
#End Region


    ' ===========================================================================
    '                              HIGH LEVEL FUNCTIONS
    ' ===========================================================================


#Region "HIGH LEVEL FUNCTIONS"
    ''' <summary>
    ''' Asc maps characters above 127 through the current ANSI code page, so the result depends on
    ''' system settings and can exceed 255 for double-byte code pages. AscW gives the Unicode code
    ''' point. Asc throws on an empty string, which is why SecureAscO checks for it first.
    ''' </summary>
    Friend Function AscO(ByVal vstrText As String) As Integer
        '       OVERRIDE OF "ASC" FOR UNICODE ONLY

        AscO = Asc(vstrText)
    End Function
    ''' <summary>
    ''' Chr accepts -32768 to 65535. Codes 128 to 255 go through the ANSI code page, so
    ''' ChrO(AscO(c)) gives back c only when c exists in that code page.
    ''' </summary>
    Friend Function ChrO(ByVal vintCharCode As Integer) As Char
        '       OVERRIDE OF "CHR" FOR UNICODE ONLY

        ChrO = Chr(vintCharCode)
    End Function
    ''' <summary>
    ''' Pads with spaces on the right or cuts from the right. Example: "ab" with length 4 becomes
    ''' "ab  ", and "abcdef" with length 4 becomes "abcd". A Nothing string has length 0 and is
    ''' padded with spaces, and a negative length makes Left throw.
    ''' </summary>
    Friend Sub FixedLenStrInit(ByRef rstrIStr As String, ByVal vintFixedLen As Integer)
        '       FOR WORKING ON FIXED LENGTH STRING: IT FORCES THE SPECIFIED FIXED LENGTH
        '       AFTER TRUEBASIC1 FUNCTION:   public subroutine Fixedlenstrinit(inout string8 rIStr,Fixedlen as integer)
        '       CALLED BY:       (USER DEFINED FUNCTIONS)

        ' *** VAR ***
        ' *** END VAR ***

        If Len(rstrIStr) <> vintFixedLen Then
            If Len(rstrIStr) < vintFixedLen Then
                rstrIStr = rstrIStr & Space(vintFixedLen - Len(rstrIStr))
            Else
                rstrIStr = Left(rstrIStr, vintFixedLen)
            End If
        End If
    End Sub

    Friend Function IIfBln(ByVal vblnCond As Boolean, ByVal vblnTrue As Boolean, ByVal vblnFalse As Boolean) As Boolean
        '       (XBASIC-LIKE) "IMMEDIATE-IF" (AS A FUNCTION ABLE TO TREAT BOOLEANs)
        '       IF "vblnCond" IS TRUE, RETURNs "vblnTrue"; OTHERWISE RETURNS "vblnFalse"
        '       CALLED BY:       (USER DEFINED FUNCTIONS)
        '       WHEN WANT TO CHECK FOR NULL VALUES, LOGIC IS: IIf(IsDBNull(obj),Nothing,DirectCast(obj,type))

        If vblnCond Then
            IIfBln = vblnTrue
        Else
            IIfBln = vblnFalse
        End If
    End Function
    Friend Function IIfCol(ByVal vblnCond As Boolean, ByVal vcolTrueColor As Color, ByVal vcolFalseColor As Color) As Color
        '       (XBASIC-LIKE) "IMMEDIATE-IF" (AS A FUNCTION ABLE TO TREAT COLORs)
        '       IF "vblnCond" IS TRUE, RETURNs "vcolTrueColor"; OTHERWISE RETURNS "vcolFalseColor"
        '       CALLED BY:       (USER DEFINED FUNCTIONS)
        '       WHEN WANT TO CHECK FOR NULL VALUES, LOGIC IS: IIf(IsDBNull(obj),Nothing,DirectCast(obj,type))

        If vblnCond Then
            IIfCol = vcolTrueColor
        Else
            IIfCol = vcolFalseColor
        End If
    End Function
    Friend Function IIfDtm(ByVal vblnCond As Boolean, ByVal vdtmTrueDate As DateTime, ByVal vdtmFalseDate As DateTime) As DateTime
        '       (XBASIC-LIKE) "IMMEDIATE-IF" (AS A FUNCTION ABLE TO TREAT DATEs)
        '       IF "vblnCond" IS TRUE, RETURNs "vdtmTrueDate"; OTHERWISE RETURNS "vdtmFalseDate"
        '       CALLED BY:       (USER DEFINED FUNCTIONS)
        '       WHEN WANT TO CHECK FOR NULL VALUES, LOGIC IS: IIf(IsDBNull(obj),Nothing,DirectCast(obj,type))

        If vblnCond Then
            IIfDtm = vdtmTrueDate
        Else
            IIfDtm = vdtmFalseDate
        End If
    End Function
    Friend Function IIfInt(ByVal vblnCond As Boolean, ByVal vintTrueInteger As Integer, ByVal vintFalseInteger As Integer) As Integer
        '       (XBASIC-LIKE) "IMMEDIATE-IF" (AS A FUNCTION ABLE TO TREAT INTEGERs)
        '       IF "vblnCond" IS TRUE, RETURNs "vintTrueInteger"; OTHERWISE RETURNS "vintFalseInteger"
        '       CALLED BY:       (USER DEFINED FUNCTIONS)
        '       WHEN WANT TO CHECK FOR NULL VALUES, LOGIC IS: IIf(IsDBNull(obj),Nothing,DirectCast(obj,type))

        If vblnCond Then
            IIfInt = vintTrueInteger
        Else
            IIfInt = vintFalseInteger
        End If
    End Function
    Friend Function IIfLng(ByVal vblnCond As Boolean, ByVal vlngTrueLong As Long, ByVal vlngFalseLong As Long) As Long
        '       (XBASIC-LIKE) "IMMEDIATE-IF" (AS A FUNCTION ABLE TO TREAT LONGs)
        '       IF "vblnCond" IS TRUE, RETURNs "vlngTrueLong"; OTHERWISE RETURNS "vlngFalseLong"
        '       CALLED BY:       (USER DEFINED FUNCTIONS)
        '       WHEN WANT TO CHECK FOR NULL VALUES, LOGIC IS: IIf(IsDBNull(obj),Nothing,DirectCast(obj,type))

        If vblnCond Then
            IIfLng = vlngTrueLong
        Else
            IIfLng = vlngFalseLong
        End If
    End Function
    Friend Function IIfSho(ByVal vblnCond As Boolean, ByVal vshoTrueShort As Short, ByVal vshoFalseShort As Short) As Short
        '       (XBASIC-LIKE) "IMMEDIATE-IF" (AS A FUNCTION ABLE TO TREAT SHORTs)
        '       IF "vblnCond" IS TRUE, RETURNs "vshoTrueShort"; OTHERWISE RETURNS "vshoFalseShort"
        '       CALLED BY:       (USER DEFINED FUNCTIONS)
        '       WHEN WANT TO CHECK FOR NULL VALUES, LOGIC IS: IIf(IsDBNull(obj),Nothing,DirectCast(obj,type))

        If vblnCond Then
            IIfSho = vshoTrueShort
        Else
            IIfSho = vshoFalseShort
        End If
    End Function
    Friend Function IIfSng(ByVal vblnCond As Boolean, ByVal vsngTrueSingle As Single, ByVal vsngFalseSingle As Single) As Single
        '       (XBASIC-LIKE) "IMMEDIATE-IF" (AS A FUNCTION ABLE TO TREAT SINGLEs)
        '       IF "vblnCond" IS TRUE, RETURNs "vsngTrueSingle"; OTHERWISE RETURNS "vsngFalseSingle"
        '       CALLED BY:       (USER DEFINED FUNCTIONS)
        '       WHEN WANT TO CHECK FOR NULL VALUES, LOGIC IS: IIf(IsDBNull(obj),Nothing,DirectCast(obj,type))

        If vblnCond Then
            IIfSng = vsngTrueSingle
        Else
            IIfSng = vsngFalseSingle
        End If
    End Function
    Friend Function IIfDbl(ByVal vblnCond As Boolean, ByVal vdblTrueDouble As Double, ByVal vdblFalseDouble As Double) As Double
        '       (XBASIC-LIKE) "IMMEDIATE-IF" (AS A FUNCTION ABLE TO TREAT DOUBLEs)
        '       IF "vblnCond" IS TRUE, RETURNs "vdblTrueDouble"; OTHERWISE RETURNS "vdblFalseDouble"
        '       CALLED BY:       (USER DEFINED FUNCTIONS)
        '       WHEN WANT TO CHECK FOR NULL VALUES, LOGIC IS: IIf(IsDBNull(obj),Nothing,DirectCast(obj,type))

        If vblnCond Then
            IIfDbl = vdblTrueDouble
        Else
            IIfDbl = vdblFalseDouble
        End If
    End Function
    Friend Function IIfByt(ByVal vblnCond As Boolean, ByVal vbytTrueByte As Byte, ByVal vbytFalseByte As Byte) As Byte
        '       (XBASIC-LIKE) "IMMEDIATE-IF" (AS A FUNCTION ABLE TO TREAT BYTEs)
        '       IF "vblnCond" IS TRUE, RETURNs "vbytTrueByte"; OTHERWISE RETURNS "vbytFalseByte"
        '       CALLED BY:       (USER DEFINED FUNCTIONS)
        '       WHEN WANT TO CHECK FOR NULL VALUES, LOGIC IS: IIf(IsDBNull(obj),Nothing,DirectCast(obj,type))

        If vblnCond Then
            IIfByt = vbytTrueByte
        Else
            IIfByt = vbytFalseByte
        End If
    End Function
    Friend Function IIfStr(ByVal vblnCond As Boolean, ByVal vstrTrueString As String, ByVal vstrFalseString As String) As String
        '       (XBASIC-LIKE) "IMMEDIATE-IF" (AS A FUNCTION ABLE TO TREAT STRINGs)
        '       IF "vblnCond" IS TRUE, RETURNs "vstrTrueString"; OTHERWISE RETURNS "vstrFalseString"
        '       CALLED BY:       (USER DEFINED FUNCTIONS)
        '       WHEN WANT TO CHECK FOR NULL VALUES, LOGIC IS: IIf(IsDBNull(obj),Nothing,DirectCast(obj,type))

        If vblnCond Then
            IIfStr = vstrTrueString
        Else
            IIfStr = vstrFalseString
        End If
    End Function
    Friend Function IIfTri(ByVal vblnCond As Boolean, ByVal vtriTrueTriState As TriState, ByVal vtriFalseTriState As TriState) As TriState
        '       (XBASIC-LIKE) "IMMEDIATE-IF" (AS A FUNCTION ABLE TO TREAT TRISTATEs)
        '       IF "vblnCond" IS TRUE, RETURNs "vtriTrueTriState"; OTHERWISE RETURNS "vtriFalseTriState"
        '       CALLED BY:       (USER DEFINED FUNCTIONS)
        '       WHEN WANT TO CHECK FOR NULL VALUES, LOGIC IS: IIf(IsDBNull(obj),Nothing,DirectCast(obj,type))

        If vblnCond Then
            IIfTri = vtriTrueTriState
        Else
            IIfTri = vtriFalseTriState
        End If
    End Function
    Friend Function IIfChr(ByVal vblnCond As Boolean, ByVal vchrTrueChar As Char, ByVal vchrFalseChar As Char) As Char
        '       (XBASIC-LIKE) "IMMEDIATE-IF" (AS A FUNCTION ABLE TO TREAT CHARs)
        '       IF "vblnCond" IS TRUE, RETURNs "vchrTrueChar"; OTHERWISE RETURNS "vchrFalseChar"
        '       CALLED BY:       (USER DEFINED FUNCTIONS)
        '       WHEN WANT TO CHECK FOR NULL VALUES, LOGIC IS: IIf(IsDBNull(obj),Nothing,DirectCast(obj,type))

        If vblnCond Then
            IIfChr = vchrTrueChar
        Else
            IIfChr = vchrFalseChar
        End If
    End Function
    Friend Function InstrCount(ByVal vstrText As String, ByVal vstrSearchText As String, _
     ByVal vintCountFrom As Integer, ByVal vintCountTo As Integer) As Integer
        'counts the number of times vstrSearchText is found inside vstrText,
        ' starting from vintCountFrom and ending at vintcountTo
        'IN:            vstrtext        text contaning the pattern vstrSearchText
        '               vstrSearchText  pattern to search for
        '               vintCountFrom   (1 is first char): start vstrText parsing from here, il <=0 then 1 is assumed
        '               vintCountTo     (1 is first char): stop  vstrText parsing at   here, if <=0 then infinity (VBLen(vstrText)) is assumed
        'OUT:           returns         number of times vstrSearchText appears in vstrText between vintcountFrom and vintCountTo
        'CALLED BY:     user-defined functions

        Dim intCount As Integer
        Dim intPos As Integer

        ' *** VAR ***
        ' *** END VAR ***

        intCount = 0
        ' A vintCountFrom of 0 or less starts at the first character. Each search resumes one
        ' character after the last match, not after its end, so matches may overlap: "aaaa"
        ' searched for "aa" counts 3 (at positions 1, 2 and 3). The comparison is binary, so case
        ' matters.
        intPos = MaxInt(vintCountFrom - 1, 0)
        Do
            intPos = InStr(intPos + 1, vstrText, vstrSearchText)
            If intPos > 0 Then
                ' A match counts only if it ends at or before vintCountTo. The first match that
                ' ends later stops the loop, because every later match ends later still. Example:
                ' "abab" searched for "ab" with vintCountTo = 3 counts only the match at 1, since
                ' the match at 3 ends at 4.
                If vintCountTo >= 1 And intPos + Len(vstrSearchText) - 1 > vintCountTo Then
                    Exit Do
                Else
                    intCount = intCount + 1
                End If
            End If
        Loop Until intPos = 0
        InstrCount = intCount
    End Function
    ''' <summary>
    ''' Only the ticks are compared; DateTime.Kind is ignored.
    ''' </summary>
    Friend Function MaxDtm(ByVal vdtmADate As DateTime, ByVal vdtmBDate As DateTime) As DateTime
        '       RETURNS THE MAXIMUM OF TWO DATES
        '       CALLED BY:       USER DEFINED FUNCTIONS

        If vdtmADate > vdtmBDate Then
            MaxDtm = vdtmADate
        Else
            MaxDtm = vdtmBDate
        End If
    End Function
    ''' <summary>
    ''' On a tie the second argument is returned.
    ''' </summary>
    Friend Function MaxInt(ByVal vintAInteger As Integer, ByVal vintBInteger As Integer) As Integer
        '       RETURNS THE MAXIMUM OF TWO INTEGERs
        '       CALLED BY:       USER DEFINED FUNCTIONS

        If vintAInteger > vintBInteger Then
            MaxInt = vintAInteger
        Else
            MaxInt = vintBInteger
        End If
    End Function
    Friend Function MaxLng(ByVal vlngALong As Long, ByVal vlngBLong As Long) As Long
        '       RETURNS THE MAXIMUM OF TWO LONGs
        '       CALLED BY:       USER DEFINED FUNCTIONS

        If vlngALong > vlngBLong Then
            MaxLng = vlngALong
        Else
            MaxLng = vlngBLong
        End If
    End Function
    Friend Function MaxSho(ByVal vshoAShort As Short, ByVal vshoBShort As Short) As Short
        '       RETURNS THE MAXIMUM OF TWO SHORTs
        '       CALLED BY:      USER DEFINED FUNCTIONS

        If vshoAShort > vshoBShort Then
            MaxSho = vshoAShort
        Else
            MaxSho = vshoBShort
        End If
    End Function
    Friend Function MaxSng(ByVal vsngASingle As Single, ByVal vsngBSingle As Single) As Single
        '       RETURNS THE MAXIMUM OF TWO SINGLEs
        '       CALLED BY:       USER DEFINED FUNCTIONS

        If vsngASingle > vsngBSingle Then
            MaxSng = vsngASingle
        Else
            MaxSng = vsngBSingle
        End If
    End Function
    ''' <summary>
    ''' Every comparison with NaN is False, so the second argument wins: MaxDbl(NaN, 1) = 1, but
    ''' MaxDbl(1, NaN) = NaN.
    ''' </summary>
    Friend Function MaxDbl(ByVal vdblADouble As Double, ByVal vdblBDouble As Double) As Double
        '       RETURNS THE MAXIMUM OF TWO DOUBLEs
        '       CALLED BY:       USER DEFINED FUNCTIONS

        If vdblADouble > vdblBDouble Then
            MaxDbl = vdblADouble
        Else
            MaxDbl = vdblBDouble
        End If
    End Function
    Friend Function MinDtm(ByVal vdtmADate As DateTime, ByVal vdtmBDate As DateTime) As DateTime
        '       RETURNS THE MINUMUM OF TWO DATEs
        '       CALLED BY:       USER DEFINED FUNCTIONS

        If vdtmADate < vdtmBDate Then
            MinDtm = vdtmADate
        Else
            MinDtm = vdtmBDate
        End If
    End Function
    Friend Function MinInt(ByVal vintAInteger As Integer, ByVal vintBInteger As Integer) As Integer
        '       RETURNS THE MINUMUM OF TWO INTEGERs
        '       CALLED BY:       USER DEFINED FUNCTIONS


        If vintAInteger < vintBInteger Then
            MinInt = vintAInteger
        Else
            MinInt = vintBInteger
        End If
    End Function
    Friend Function MinLng(ByVal vlngALong As Long, ByVal vlngBLong As Long) As Long
        '       RETURNS THE MINUMUM OF TWO LONGs
        '       CALLED BY:       USER DEFINED FUNCTIONS


        If vlngALong < vlngBLong Then
            MinLng = vlngALong
        Else
            MinLng = vlngBLong
        End If
    End Function
    Friend Function MinSho(ByVal vshoAShort As Short, ByVal vshoBShort As Short) As Short
        '       RETURNS THE MINUMUM OF TWO SHORTs
        '       CALLED BY:       USER DEFINED FUNCTIONS


        If vshoAShort < vshoBShort Then
            MinSho = vshoAShort
        Else
            MinSho = vshoBShort
        End If
    End Function
    Friend Function MinSng(ByVal vsngASingle As Single, ByVal vsngBSingle As Single) As Single
        '       RETURNS THE MINUMUM OF TWO SINGLEs
        '       CALLED BY:       USER DEFINED FUNCTIONS


        If vsngASingle < vsngBSingle Then
            MinSng = vsngASingle
        Else
            MinSng = vsngBSingle
        End If
    End Function
    ''' <summary>
    ''' Same NaN rule as MaxDbl: MinDbl(NaN, 1) = 1, but MinDbl(1, NaN) = NaN.
    ''' </summary>
    Friend Function MinDbl(ByVal vdblADouble As Double, ByVal vdblBDouble As Double) As Double
        '       RETURNS THE MINUMUM OF TWO DOUBLEs
        '       CALLED BY:       USER DEFINED FUNCTIONS


        If vdblADouble < vdblBDouble Then
            MinDbl = vdblADouble
        Else
            MinDbl = vdblBDouble
        End If
    End Function
    ''' <summary>
    ''' The minimum is tested first. If vintMinInt &gt; vintMaxInt, a value below the minimum
    ''' returns the minimum and every other value returns the maximum: MinMaxInt(5, 10, 0) = 10 and
    ''' MinMaxInt(20, 10, 0) = 0.
    ''' </summary>
    Friend Function MinMaxInt(ByVal vintIInt As Integer, ByVal vintMinInt As Integer, ByVal vintMaxInt As Integer) As Integer
        '       IF "vintIInt" BELONGS TO [vintMinInt, vintMaxInt], RETURNS "vintIInt" UNCHANGED
        '       IF "vintIInt" IS < vintMINIMUM RETURNS vintMINIMUM; IF IT'S > vintMAXIMUM RETURNS vintMAXIMUM
        '       CALLED BY: user defined functions

        If vintIInt < vintMinInt Then
            MinMaxInt = vintMinInt
        Else
            If vintIInt > vintMaxInt Then
                MinMaxInt = vintMaxInt
            Else
                MinMaxInt = vintIInt
            End If
        End If
    End Function
    Friend Function MinMaxLng(ByVal vlngILong As Long, ByVal vlngMinLong As Long, ByVal vlngMaxLong As Long) As Long
        '       IF "vlngILong" BELONGS TO [vlngMinLong, vlngMaxLong], RETURNS "vlngILong" UNCHANGED
        '       IF "vlngILong" IS < vlngMINIMUM RETURNS vlngMINIMUM; IF IT'S > vlngMAXIMUM RETURNS vlngMAXIMUM
        '       CALLED BY:       user defined functions


        If vlngILong < vlngMinLong Then
            MinMaxLng = vlngMinLong
        Else
            If vlngILong > vlngMaxLong Then
                MinMaxLng = vlngMaxLong
            Else
                MinMaxLng = vlngILong
            End If
        End If
    End Function
    Friend Function MinMaxSho(ByVal vshoIShort As Short, ByVal vshoMinShort As Short, ByVal vshoMaxShort As Short) As Short
        '       IF "vshoIShort" BELONGS TO [vshoMinShort, vshoMaxShort], RETURNS "vshoIShort" UNCHANGED
        '       IF "vshoIShort" IS < vshoMINIMUM RETURNS vshoMINIMUM; IF IT'S > vshoMAXIMUM RETURNS vshoMAXIMUM
        '       CALLED BY:       user defined functions


        If vshoIShort < vshoMinShort Then
            MinMaxSho = vshoMinShort
        Else
            If vshoIShort > vshoMaxShort Then
                MinMaxSho = vshoMaxShort
            Else
                MinMaxSho = vshoIShort
            End If
        End If
    End Function
    ''' <summary>
    ''' A NaN input fails both tests and comes back unchanged as NaN.
    ''' </summary>
    Friend Function MinMaxSng(ByVal vsngISingle As Single, ByVal vsngMinSingle As Single, ByVal vsngMaxSingle As Single) As Single
        '       IF "vsngISingle" BELONGS TO [vsngMinSingle, vsngMaxSingle], RETURNS "vsngISingle" UNCHANGED
        '       IF "vsngISingle" IS < vsngMINIMUM RETURNS vsngMINIMUM; IF IT'S > vsngMAXIMUM RETURNS vsngMAXIMUM
        '       CALLED BY:       user defined functions


        If vsngISingle < vsngMinSingle Then
            MinMaxSng = vsngMinSingle
        Else
            If vsngISingle > vsngMaxSingle Then
                MinMaxSng = vsngMaxSingle
            Else
                MinMaxSng = vsngISingle
            End If
        End If
    End Function
    Friend Function MinMaxDtm(ByVal vdtmIDate As DateTime, ByVal vdtmMinDate As DateTime, ByVal vdtmMaxDate As DateTime) As DateTime
        '       IF "vdtmIDate" BELONGS TO [vdtmMinDate, vdtmMaxDate], RETURNS "vdtmIDate" UNCHANGED
        '       IF "vdtmIDate" IS < vdtmMINIMUM RETURNS vdtmMINIMUM; IF IT'S > vdtmMAXIMUM RETURNS vdtmMAXIMUM
        '       CALLED BY:       user defined functions

        If vdtmIDate < vdtmMinDate Then
            MinMaxDtm = vdtmMinDate
        Else
            If vdtmIDate > vdtmMaxDate Then
                MinMaxDtm = vdtmMaxDate
            Else
                MinMaxDtm = vdtmIDate
            End If
        End If
    End Function
    ''' <summary>
    ''' As with MinMaxSng, a NaN input fails both tests and is returned as NaN.
    ''' </summary>
    Friend Function MinMaxDbl(ByVal vdblIDouble As Double, ByVal vdblMinDouble As Double, ByVal vdblMaxDouble As Double) As Double
        '       IF "vdblIDouble" BELONGS TO [vdblMinDouble, vdblMaxDouble], RETURNS "vdblIDouble" UNCHANGED
        '       IF "vdblIDouble" IS < vdblMINIMUM RETURNS vdblMINIMUM; IF IT'S > vdblMAXIMUM RETURNS vdblMAXIMUM
        '       CALLED BY:       user defined functions


        If vdblIDouble < vdblMinDouble Then
            MinMaxDbl = vdblMinDouble
        Else
            If vdblIDouble > vdblMaxDouble Then
                MinMaxDbl = vdblMaxDouble
            Else
                MinMaxDbl = vdblIDouble
            End If
        End If
    End Function
    ''' <summary>
    ''' Example: "12/34/5" returns "12" and leaves "34/5", and the third call returns "5" and leaves
    ''' "". A trailing separator, as in "12/", also leaves "", so the caller cannot tell an empty
    ''' last field from the end of the text.
    ''' </summary>
    Friend Function NextStr(ByRef rstrReadText As String, Optional ByVal vstrSeparator As String = gstrNUM_SEP) As String
        '       RETURNS SUBSTRING FROM BEGINNING OF rstrReadText TO THE FIRST OCCURRENCE
        '       OF vstrSeparator, AND DELETES THIS SUBSTRING + vstrSeparator FROM
        '       rstrReadText. IF no vstrSeparator IS FOUND, RETURNS EVERITHING IN THE
        '       rstrReadText AND REPLACES rstrReadText BY ""
        '       CALLED BY:       user defined functions

        ' *** VAR ***
        Dim intFoundPos As Integer
        ' *** END VAR ***

        intFoundPos = InStr(rstrReadText, vstrSeparator)
        ' An empty separator is found at position 1, so the call returns "" and leaves the text
        ' unchanged. A loop that runs until the text is "" would then never end.
        If intFoundPos > 0 Then
            NextStr = Left(rstrReadText, intFoundPos - 1)
            rstrReadText = Mid(rstrReadText, intFoundPos + vstrSeparator.Length) 'NUM_SEP is not overlapping, so VBlen(vstrSeparator) = Len(vstrSeparator)
        Else
            ' InStr finds nothing in a Nothing text, and If() turns that Nothing into "", so the
            ' caller always gets a string back.
            NextStr = If(rstrReadText, "")
            rstrReadText = ""
        End If
    End Function
    Friend Function ObjBln(ByVal vobjBln As Object, Optional ByVal vblnNullValue As Boolean = Nothing, _
     Optional ByVal vblnErrorValue As Boolean = Nothing) As Boolean
        '       RETURNS Boolean VALUE FROM General (general object) VALUE
        '       IF CONVERSION WENT WRONG, RETURNS vblnErrorValue
        '       IF vobjBln IS NULL, RETURNS vblnNullValue

        Try
            If IsDBNull(vobjBln) Then
                ObjBln = vblnNullValue
            Else
                ' IsDBNull(Nothing) is False, so Nothing is not treated as null here.
                ' CType(Nothing, Boolean) gives False, not vblnNullValue. Text is accepted as
                ' "True" or "False", or as a number, where any non-zero number gives True.
                ObjBln = CType(vobjBln, Boolean)
            End If
        Catch ex As Exception
            ObjBln = vblnErrorValue
        End Try
    End Function
    Friend Function ObjSho(ByVal vobjSho As Object, Optional ByVal vshoNullValue As Short = Nothing, _
     Optional ByVal vshoErrorValue As Short = Nothing) As Short
        '       RETURNS short VALUE FROM General (general object) VALUE
        '       IF CONVERSION WENT WRONG, RETURNS vshoErrorValue
        '       IF vobjSho IS NULL, RETURNS vshoNullValue

        Try
            If IsDBNull(vobjSho) Then
                ObjSho = vshoNullValue
            Else
                ' Nothing gives 0 rather than vshoNullValue. Text is parsed in the current
                ' culture. Fractions round half to even (2.5 gives 2), and values that are out of
                ' range or unreadable return vshoErrorValue.
                ObjSho = CType(vobjSho, Short)
            End If
        Catch ex As Exception
            ObjSho = vshoErrorValue
        End Try
    End Function
    Friend Function ObjInt(ByVal vobjInt As Object, Optional ByVal vintNullValue As Integer = Nothing, _
     Optional ByVal vintErrorValue As Integer = Nothing) As Integer
        '       RETURNS Integer VALUE FROM General (general object) VALUE
        '       IF CONVERSION WENT WRONG, RETURNS vintErrorValue
        '       IF vobjInt IS NULL, RETURNS vintNullValue

        Try
            If IsDBNull(vobjInt) Then
                ObjInt = vintNullValue
            Else
                ' Same rules as ObjSho: Nothing gives 0, and both overflow and unreadable input
                ' return vintErrorValue.
                ObjInt = CType(vobjInt, Integer)
            End If
        Catch ex As Exception
            ObjInt = vintErrorValue
        End Try
    End Function
    Friend Function ObjSng(ByVal vobjSng As Object, Optional ByVal vsngNullValue As Single = Nothing, _
     Optional ByVal vsngErrorValue As Single = Nothing) As Single
        '       RETURNS Single VALUE FROM General (general object) VALUE
        '       IF CONVERSION WENT WRONG, RETURNS vsngErrorValue
        '       IF vobjSng IS NULL, RETURNS vsngNullValue

        Try
            If IsDBNull(vobjSng) Then
                ObjSng = vsngNullValue
            Else
                ' Nothing gives 0 rather than vsngNullValue, and text is parsed in the current
                ' culture.
                ObjSng = CType(vobjSng, Single)
            End If
        Catch ex As Exception
            ObjSng = vsngErrorValue
        End Try
    End Function
    Friend Function ObjDtm(ByVal vobjDtm As Object) As DateTime
        '       RETURNS DateTime VALUE FROM General (general object) VALUE
        '       IF CONVERSION WENT WRONG, RETURNS DtmMinValue()
        '       IF vobjDtm IS NULL, RETURNS DtmMinValue()

        Try
            If IsDBNull(vobjDtm) Then
                ObjDtm = DtmMinValue()
            Else
                ' Nothing gives the default DateTime (DateTime.MinValue). That is not the OA 0
                ' value returned for DBNull and for errors, so callers testing against DtmMinValue
                ' will miss it.
                ObjDtm = CType(vobjDtm, DateTime)
            End If
        Catch ex As Exception
            ObjDtm = DtmMinValue()
        End Try
    End Function
    Friend Function ObjDtm(ByVal vobjDtm As Object, ByVal vdtmNullValue As DateTime, ByVal vdtmErrorValue As DateTime) As _
     DateTime
        '       RETURNS DateTime VALUE FROM General (general object) VALUE
        '       IF CONVERSION WENT WRONG, RETURNS vdtmErrorValue
        '       IF vobjDtm IS NULL, RETURNS vdtmNullValue

        Try
            If IsDBNull(vobjDtm) Then
                ObjDtm = vdtmNullValue
            Else
                ObjDtm = CType(vobjDtm, DateTime)
            End If
        Catch ex As Exception
            ObjDtm = vdtmErrorValue
        End Try
    End Function
    Friend Function ObjStr(ByVal vobjStr As Object, Optional ByVal vstrNullValue As String = "", _
     Optional ByVal vstrErrorValue As String = "") As String
        '       RETURNS String VALUE FROM General (general object) VALUE
        '       IF CONVERSION WENT WRONG, RETURNS vstrErrorValue
        '       IF vobjStr IS NULL, RETURNS vstrNullValue

        ' *** VAR ***

        ' *** END VAR ***

        Try
            ' Unlike the numeric Obj functions, this one tests Nothing explicitly, so Nothing also
            ' gets vstrNullValue.
            If vobjStr Is Nothing OrElse IsDBNull(vobjStr) Then
                ObjStr = vstrNullValue
            Else
                ' ToString uses the object's own formatting, so numbers and dates come out in the
                ' current culture, not in the Data* format.
                ObjStr = vobjStr.ToString()
            End If
        Catch ex As Exception
            ObjStr = vstrErrorValue
        End Try
    End Function
    ''' <summary>
    ''' The result has alpha 255 and no colour name, so comparing it with = to a named colour such
    ''' as Color.Red gives False even when R, G and B match.
    ''' </summary>
    Friend Function RGBCol(ByVal vcolCol As Color) As Color
        '       YIELDS A TOTALLY OPAQUE COLOR FROM A GENERIC ARGB COLOR
        '       CALLED BY:  (user-defined functions)

        ' *** VAR ***

        ' *** END VAR ***

        RGBCol = System.Drawing.Color.FromArgb(vcolCol.R, vcolCol.G, vcolCol.B)
    End Function

    ''' <summary>
    ''' Randomize is called on every call, so the generator is reseeded from the system timer each
    ''' time.
    ''' </summary>
    Friend Function RndInt() As Integer
        '       RETURNS A RANDOM INT BETWEEN TO 0 AND 2147483647 (MAXINT)
        '       WITHOUT USING INTERGER OVERFLOW

        ' *** VAR ***
        ' *** END VAR ***

        Randomize()
        ' The high half is at most 32767 and is multiplied by 65536, and the low half is at most
        ' 65535. The largest result is therefore 32767 × 65536 + 65535 = 2147483647 =
        ' Integer.MaxValue, so the arithmetic never overflows and the result is never negative.
        RndInt = MinMaxInt(CInt(Int(Rnd(1) * 32768)), 0, 32767)
        ' MinMaxInt keeps each half inside 15 and 16 bits even if the Single product of Rnd and
        ' 65536 rounds up to the bound.
        RndInt = RndInt * 65536 + MinMaxInt(CInt(Int(Rnd(1) * 65536)), 0, 65535)
    End Function
    ''' <summary>
    ''' Both ends of the range are inclusive. Pass vblnCallRandomize = False when drawing many
    ''' numbers in a row, so they come from one sequence instead of being reseeded every time.
    ''' </summary>
    Friend Function RndInt(ByVal vintMinValue As Integer, ByVal vintMaxValue As Integer, Optional ByVal vblnCallRandomize As Boolean = True) As _
     Integer
        '       RETURNS A RANDOM INT BETWEEN vintMinValue and vintMaxValue), IF USING vintMinValue and vintMaxValue, 
        '       INT NUMBER WOULD OVERFLOW, THE FUNCTION result IS FORCED IN THE
        '       RANGE [vintMinValue, vintMaxValue] (MAY HAVE MORE may-have-not-zero-probabily AT THE BOUNDARIES)
        '       DOES THE Randomize() if vblnCallRandomize IS TRUE
        '       CALLED BY:       (user-defined functions)

        ' *** VAR ***
        ' *** END VAR ***

        If vblnCallRandomize Then Randomize()
        ' Example: RndInt(1, 6) computes 1 + Int(Rnd × 6), which gives 1 to 6 with equal chances.
        ' Rnd yields single-precision values, so across a range wider than about 16.7 million some
        ' integers are never drawn. The sum max - min + 1 is computed as an Integer, so it must
        ' fit in the Integer range.
        RndInt = MinMaxInt(vintMinValue + CInt(Int(Rnd(1) * (vintMaxValue - vintMinValue + 1))), vintMinValue, vintMaxValue)
    End Function
    Friend Function RndSng(ByVal vsngMinValue As Single, ByVal vsngMaxValue As Single, Optional ByVal vblnCallRandomize As Boolean = True) As _
     Single
        '       RETURNS A RANDOM SINGLE NUMBER BETWEEN vsngMinValue and vsngMaxValue)
        '       THE FUNCTION result IS FORCED IN THE RANGE [vsngMinValue, vsngMaxValue]
        '       DOES THE Randomize() if vblnCallRandomize IS TRUE
        '       CALLED BY:       (user-defined functions)


        If vblnCallRandomize Then Randomize()
        ' Example: RndSng(2, 4) gives 2 + Rnd × 2, at least 2 and just under 4. The clamp catches
        ' the rare case where the Single sum rounds up past vsngMaxValue.
        RndSng = MinMaxSng(vsngMinValue + Rnd(1) * (vsngMaxValue - vsngMinValue), vsngMinValue, vsngMaxValue)
    End Function
    Friend Function RndBool(Optional ByVal vsngProbabilityOfTrue As Single = 0.5!, Optional ByVal vblnCallRandomize As Boolean = True) As Boolean
        '       RETURNS A RANDOM BOOLEAN, WITH PROBABILITY to return True = vsngProbabilityOfTrue
        '       THEREFORE WITH PROBABILITY = 1-vsngProbabilityOfTrue WILL RETURN FALSE
        '       IT ACHIEVES THIS BY CALLING Rnd(1) and checking whether the result is below vsngProbabilityOfTrue
        '       DOES THE Randomize() if vblnCallRandomize IS TRUE
        '       CALLED BY:       user-defined functions


        If vblnCallRandomize Then Randomize()
        ' Rnd returns values in [0, 1), so a probability of 0 or less always gives False and a
        ' probability of 1 or more always gives True.
        Return Rnd(1) < vsngProbabilityOfTrue
    End Function
    ''' <summary>
    ''' In VB, Nothing equals "", so a Nothing string also returns vintDefault. Only the first
    ''' character is read.
    ''' </summary>
    Friend Function SecureAscO(ByVal vstrChar As String, ByVal vintDefault As Integer) As Integer
        '       FUNCTION TO CONVERT ASC WITHOUT RUNTIME ERROR WHEN vstrChar = ""
        '       CALLS FUNCTION "AscO", i.e. "Asc" TO WORK WITH UNICODE, SINCE "Asc" SEEMS TO WORK WITH BYTE CODE

        If vstrChar <> "" Then
            SecureAscO = AscO(Left(vstrChar, 1))
        Else
            SecureAscO = vintDefault
        End If
    End Function
    ''' <summary>
    ''' AscW returns a UTF-16 code unit, so a character outside the Basic Multilingual Plane gives
    ''' its high surrogate only.
    ''' </summary>
    Friend Function SecureAscW(ByVal vstrChar As String, ByVal vintDefault As Integer) As Integer
        '       FUNCTION TO CONVERT ASC WITHOUT RUNTIME ERROR WHEN vstrChar = ""
        '       CALLS VBASICFUNCTION "AscW", i.e. "Asc" TO WORK WITH UNICODE, SINCE "Asc" SEEMS TO WORK WITH BYTE CODE

        If vstrChar <> "" Then
            SecureAscW = AscW(Left(vstrChar, 1))
        Else
            SecureAscW = vintDefault
        End If
    End Function
    Friend Function SecureAscW(ByVal vchrChar As Char, ByVal vintDefault As Integer) As Integer
        '       FUNCTION TO CONVERT ASC WITHOUT RUNTIME ERROR WHEN vchrChar = ""
        '       CALLS VBASICFUNCTION "AscW", i.e. "Asc" TO WORK WITH UNICODE, SINCE "Asc" SEEMS TO WORK WITH BYTE CODE

        SecureAscW = AscW(vchrChar)
    End Function


#End Region


    ' ===========================================================================
    '                               STRING CONVERSION
    ' ===========================================================================


#Region "DYNAMIC STRING CONVERSION"


    ' ===========================================================================
    '                             DYNAMIC MODULE STRING
    ' ===========================================================================


#Region "CONVERSION OF DYNAMIC VARIABLES INTO STRINGS (for screen/report display)"
    ''' <summary>
    ''' CType from String parses with the current culture and rounds fractions half to even, so
    ''' "2.5" gives 2. Both overflow and unreadable text return vshoErrorVal.
    ''' </summary>
    Friend Function CultSho(ByVal vstrText As String, ByVal vshoErrorVal As Short) As Short
        ' Retrieves a culture-sensitive Short value given with dot digit separator
        ' IN: vstrText as String, vshoErrorVal as Short
        ' OUT: CultSho as Short
        ' CALLED BY: Adding to memory

        Try
            CultSho = CType(vstrText, Short)
        Catch ex As Exception
            CultSho = vshoErrorVal
        End Try
    End Function
    Friend Function CultInt(ByVal vstrText As String, ByVal vintErrorVal As Integer) As Integer
        ' Retrieves a culture-sensitive Integer value given with dot digit separator
        ' IN: vstrText as String, vintErrorVal as Integer
        ' OUT: CultInt as Integer
        ' CALLED BY: Adding to memory

        Try
            CultInt = CType(vstrText, Integer)
        Catch ex As Exception
            CultInt = vintErrorVal
        End Try
    End Function
    Friend Function CultSng(ByVal vstrText As String, Optional ByVal vsngErrorVal As Single = Nothing) As Single
        ' Retrieves a culture-sensitive Single value given with dot digit separator
        ' IN: vstrText as String, vsngErrorVal as Single
        ' OUT: CultSng as Single
        ' CALLED BY: Adding to memory

        Try
            ' The decimal separator comes from the current culture, so "1.5" reads as 1.5 only
            ' where "." is the decimal mark. Stored text should go through DataSng instead.
            CultSng = CType(vstrText, Single)
        Catch ex As Exception
            CultSng = vsngErrorVal
        End Try
    End Function
    Friend Function CultDbl(ByVal vstrText As String, ByVal vdblErrorVal As Double) As Double
        '      RETURNS CULTURE-SENSITIVE Double VALUE FROM String GIVEN WITH DOT and NUMDIGITS SEPARATOR
        '       IF CONVERSION WENT WRONG, RETURNS vdblErrorVal

        Try
            CultDbl = CType(vstrText, Double)
        Catch ex As Exception
            CultDbl = vdblErrorVal
        End Try
    End Function
    ''' <summary>
    ''' Parsing follows the current culture's date order, so the same text can give a different
    ''' date, or fail, on another system. A failure returns OA day 0, as DtmMinValue does.
    ''' </summary>
    Friend Function CultDtm(ByVal vstrText As String) As DateTime
        '       RETURNS CULTURE-SENSITIVE Datetime VALUE FROM String GIVEN WITH DOT and NUMDIGITS SEPARATOR
        '       IF CONVERSION WENT WRONG, RETURNS DtmMinValue()

        Try
            CultDtm = CType(vstrText, DateTime)
        Catch ex As Exception
            CultDtm = DtmMinValue()
        End Try
    End Function
    Friend Function CultDtm(ByVal vstrText As String, ByVal vdtmErrorVal As DateTime) As DateTime
        '       RETURNS CULTURE-SENSITIVE Datetime VALUE FROM String GIVEN WITH DOT and NUMDIGITS SEPARATOR
        '       IF CONVERSION WENT WRONG, RETURNS vdtmErrorVal

        Try
            CultDtm = CType(vstrText, DateTime)
        Catch ex As Exception
            CultDtm = vdtmErrorVal
        End Try
    End Function

    ''' <summary>
    ''' The text form is always the English "True" or "False" in every culture. Only the "1"/"0"
    ''' form pairs with DataBln and DataStr(Boolean).
    ''' </summary>
    Friend Function CultStr(ByVal vblnBool As Boolean, ByVal vblnNumeric As Boolean) As String
        '       RETURNS DATA STRING FROM Boolean VALUE
        '       VALUES ARE True/False, or, if vblnNumeric=True, 1 or 0.

        If vblnNumeric Then
            CultStr = IIfStr(vblnBool, "1", "0")
        Else
            CultStr = IIfStr(vblnBool, "True", "False")
        End If
    End Function
    Friend Function CultStr(ByVal vshoNum As Short) As String
        '       RETURNS CULTURAL STRING FROM Short VALUE

        CultStr = CStr(vshoNum)
    End Function
    Friend Function CultStr(ByVal vshoNum As Short, ByVal vblnGroupDigits As Boolean) As String
        '       RETURNS CULTURAL STRING FROM Short VALUE (MAYBE GROUPING DIGITS EVERY THREDS)

        If vblnGroupDigits Then
            ' FormatNumber is called with a leading zero and without parentheses for negatives.
            ' With grouping on, 12345 shows as "12,345" under a culture that groups digits with
            ' commas.
            CultStr = FormatNumber(vshoNum, 0, TriState.[True], TriState.[False], TriState.[True])
        Else
            CultStr = FormatNumber(vshoNum, 0, TriState.[True], TriState.[False], TriState.[False])
        End If
    End Function
    Friend Function CultStr(ByVal vintNum As Integer) As String
        '       RETURNS CULTURAL STRING FROM Integer VALUE

        CultStr = CStr(vintNum)
    End Function
    Friend Function CultStr(ByVal vintNum As Integer, ByVal vblnGroupDigits As Boolean) As String
        '       RETURNS CULTURAL STRING FROM Integer VALUE (MAYBE GROUPING DIGITS EVERY THREDS)

        If vblnGroupDigits Then
            CultStr = FormatNumber(vintNum, 0, TriState.[True], TriState.[False], TriState.[True])
        Else
            CultStr = FormatNumber(vintNum, 0, TriState.[True], TriState.[False], TriState.[False])
        End If
    End Function
    Friend Function CultStr(ByVal vlngNum As Long) As String
        '       RETURNS CULTURAL STRING FROM Long VALUE

        CultStr = CStr(vlngNum)
    End Function
    Friend Function CultStr(ByVal vlngNum As Long, ByVal vblnGroupDigits As Boolean) As String
        '       RETURNS CULTURAL STRING FROM Long VALUE (MAYBE GROUPING DIGITS EVERY THREDS)

        If vblnGroupDigits Then
            CultStr = FormatNumber(vlngNum, 0, TriState.[True], TriState.[False], TriState.[True])
        Else
            CultStr = FormatNumber(vlngNum, 0, TriState.[True], TriState.[False], TriState.[False])
        End If
    End Function
    ''' <summary>
    ''' CStr uses the current culture's decimal separator, so 1.5 shows as "1,5" under a culture
    ''' with a comma decimal mark. Use DataStr for text that must be read back.
    ''' </summary>
    Friend Function CultStr(ByVal vsngNum As Single) As String
        '       RETURNS CULTURAL STRING FROM Single VALUE
        '       (DOES NOT GROUP ANY DIGITS; NO FIXED DIGIT AFTER DECIMAL)

        CultStr = CStr(vsngNum)
    End Function
    ''' <summary>
    ''' A digit count of -1 makes FormatNumber use the culture's default number of decimals.
    ''' Otherwise the value is rounded to that many digits, so 1.26 with 1 digit shows "1.3".
    ''' </summary>
    Friend Function CultStr(ByVal vsngNum As Single, ByVal vintNumDigitsAfterDecimal As Integer, ByVal vblnGroupDigits As Boolean) As String
        '       RETURNS CULTURAL STRING FROM Single VALUE WITH GIVEN MAX NUMBER OF DIGITS AFTER DECIMAL
        '       (MAYBE GROUPING DIGITS EVERY THREDS)
        '       CALLED BY: ONLYSCREEN non-data functions


        If vblnGroupDigits Then
            CultStr = FormatNumber(vsngNum, vintNumDigitsAfterDecimal, TriState.[True], TriState.[False], TriState.[True])
        Else
            CultStr = FormatNumber(vsngNum, vintNumDigitsAfterDecimal, TriState.[True], TriState.[False], TriState.[False])
        End If
    End Function
    Friend Function CultStr(ByVal vdblNum As Double) As String
        '       RETURNS CULTURAL STRING FROM Double VALUE
        '       (DOES NOT GROUP ANY DIGITS; NO FIXED DIGIT AFTER DECIMAL)

        CultStr = CStr(vdblNum)
    End Function
    Friend Function CultStr(ByVal vdblNum As Double, ByVal vintNumDigitsAfterDecimal As Integer, ByVal vblnGroupDigits As Boolean) As String
        '       RETURNS CULTURAL STRING FROM Double VALUE WITH GIVEN MAX NUMBER OF DIGITS AFTER DECIMAL
        '       (MAYBE GROUPING DIGITS EVERY THREDS)
        '       CALLED BY: ONLYSCREEN non-data functions


        If vblnGroupDigits Then
            CultStr = FormatNumber(vdblNum, vintNumDigitsAfterDecimal, TriState.[True], TriState.[False], TriState.[True])
        Else
            CultStr = FormatNumber(vdblNum, vintNumDigitsAfterDecimal, TriState.[True], TriState.[False], TriState.[False])
        End If
    End Function
    ''' <summary>
    ''' Both patterns come from the current culture, so this text is for display only and may not
    ''' parse back under another culture.
    ''' </summary>
    Friend Function CultStr(ByVal vdtmDate As DateTime, ByVal vblnIncludeTime As Boolean) As String
        '       RETURNS DATA STRING FROM Date VALUE, CULTURE-SENSITIVE
        '       DATE ELEMENTS SEPERATED ACCORDING TO CURRENT LOCALE DATE SEPARATOR ("/" OR "-")
        '       NO SEC, 24HOURS FORMAT IF vblnIncludeTime=True

        If vblnIncludeTime Then
            CultStr = vdtmDate.ToShortDateString & " " & vdtmDate.ToShortTimeString
        Else
            CultStr = vdtmDate.ToShortDateString
        End If
    End Function
    'data functions casting to string
    Friend Function DataBln(ByVal vstrDataStr As String) As Boolean
        '       RETURNS INVARIANT BOOLEAN VALUE FROM INVARIANT String
        '       VALID STRINGS ARE "0"=False and "1"=True

        DataBln = Trim(vstrDataStr) <> "0"
    End Function
    Friend Function DataByt(ByVal vstrDataStr As String, Optional ByVal vbytErrorVal As Byte = Nothing) As Byte
        '       RETURNS INVARIANT Byte VALUE FROM INVARIANT String
        '       IF CONVERSION WENT WRONG, RETURNS vbytErrorVal

        Try
            ' Val never fails on text. It reads leading digits and stops at the first character it
            ' cannot use, so "12abc" gives 12 and "abc" gives 0, not vbytErrorVal. Val also skips
            ' blanks, so "1 2" gives 12. The error value comes back only when CType fails, that is
            ' when the number falls outside 0 to 255, as with "256" or "-1". Fractions round half
            ' to even: "2.5" gives 2 and "3.5" gives 4.
            DataByt = CType(Val(vstrDataStr), Byte)
        Catch ex As Exception
            DataByt = vbytErrorVal
        End Try
    End Function
    Friend Function DataSho(ByVal vstrDataStr As String, Optional ByVal vshoErrorVal As Short = Nothing) As Short
        '       RETURNS INVARIANT Short VALUE FROM INVARIANT String
        '       IF CONVERSION WENT WRONG, RETURNS vshoErrorVal

        Try
            ' Same Val rules as DataByt: only a number outside the Short range returns
            ' vshoErrorVal, and unreadable text gives 0.
            DataSho = CType(Val(vstrDataStr), Short)
        Catch ex As Exception
            DataSho = vshoErrorVal
        End Try
    End Function
    Friend Function DataInt(ByVal vstrDataStr As String, Optional ByVal vintErrorVal As Integer = Nothing) As Integer
        '       RETURNS INVARIANT Integer VALUE FROM INVARIANT String
        '       IF CONVERSION WENT WRONG, RETURNS vintErrorVal

        Try
            ' Same Val rules as DataByt, with the Integer range deciding when vintErrorVal is
            ' returned.
            DataInt = CType(Val(vstrDataStr), Integer)
        Catch ex As Exception
            DataInt = vintErrorVal
        End Try
    End Function
    ''' <summary>
    ''' ToOle packs the colour as blue × 65536 + green × 256 + red and drops alpha. Example: R=1,
    ''' G=2, B=3 gives 197121. Known system colours, such as SystemColors.Control, become their
    ''' system-colour codes instead, which have the high bit set and so are negative.
    ''' </summary>
    Friend Function DataInt(ByVal vcolColor As Color) As Integer
        '       RETURNS INVARIANT Integer VALUE (TO PASS WITHOUT INTEGER OVERFLOW) FROM INVARIANT Color

        DataInt = System.Drawing.ColorTranslator.ToOle(vcolColor)
    End Function
    Friend Function DataLng(ByVal vstrDataStr As String, Optional ByVal vlngErrorVal As Long = Nothing) As Long
        '       RETURNS INVARIANT Long VALUE FROM INVARIANT String
        '       IF CONVERSION WENT WRONG, RETURNS vlngErrorVal

        Try
            ' Val returns a Double, so digits past about 15 to 16 significant places are lost.
            ' Example: "9007199254740993" gives 9007199254740992.
            DataLng = CType(Val(vstrDataStr), Long)
        Catch ex As Exception
            DataLng = vlngErrorVal
        End Try
    End Function
    Friend Function DataSng(ByVal vstrDataStr As String, Optional ByVal vsngErrorVal As Single = Nothing) As Single
        '       RETURNS INVARIANT Single VALUE FROM INVARIANT String
        '       IF CONVERSION WENT WRONG, RETURNS vsngErrorVal

        Try
            DataSng = CType(Val(vstrDataStr), Single)
        Catch ex As Exception
            DataSng = vsngErrorVal
        End Try
    End Function
    Friend Function DataSng(ByVal vstrDataStr As String, ByVal vblnReplaceCommaFirst As Boolean) As Single
        '       RETURNS INVARIANT Single VALUE FROM INVARIANT String, ASSUMING ANY COMMA-DASH pairS is actually a DOT-DIGIT
        '       ONLY REPLACES COMMAS IF NO DOTS ARE FOUND (PART OF 2nd ALGORITHM)

        Try
            If vblnReplaceCommaFirst Then
                ' Every comma becomes a dot, whether or not the text already holds a dot. Example:
                ' "1,5" gives 1.5, while "1.000,5" becomes "1.000.5" and Val stops at the second
                ' dot, giving 1.
                DataSng = CType(Val(SReplace(vstrDataStr, ",", ".")), Single)
            Else
                DataSng = CType(Val(vstrDataStr), Single)
            End If
        Catch ex As Exception
            ' On failure this overload returns 0, because it takes no error-value argument.
            DataSng = Nothing
        End Try
    End Function
    Friend Function DataDbl(ByVal vstrDataStr As String, Optional ByVal vdblErrorVal As Double = Nothing) As Double
        '       RETURNS INVARIANT Double VALUE FROM INVARIANT String
        '       IF CONVERSION WENT WRONG, RETURNS VDBLERRORVAL

        Try
            DataDbl = Val(vstrDataStr)
        Catch ex As Exception
            DataDbl = vdblErrorVal
        End Try
    End Function
    Friend Function DataDbl(ByVal vstrDataStr As String, ByVal vblnReplaceCommaFirst As Boolean) As Double
        '       RETURNS INVARIANT Dobule VALUE FROM INVARIANT String, ASSUMING ANY COMMA-DASH pairS is actually a DOT-DIGIT
        '       ONLY REPLACES COMMAS IF NO DOTS ARE FOUND (PART OF 2nd ALGORITHM)

        If vblnReplaceCommaFirst Then
            ' Uses the same comma rule as the Single overload.
            DataDbl = Val(SReplace(vstrDataStr, ",", "."))
        Else
            DataDbl = Val(vstrDataStr)
        End If
    End Function
    Friend Function DataDec(ByVal vstrDataStr As String, Optional ByVal vdecErrorVal As Decimal = Nothing) As Decimal
        '       RETURNS Decimal VALUE FROM INVARIANT String
        '       IF CONVERSION WENT WRONG, RETURNS vdecErrorVal

        Try
            ' The value passes through a Double, so the Decimal gets only Double precision.
            ' vdecErrorVal is returned only when that Double lies outside the Decimal range.
            DataDec = CType(Val(vstrDataStr), Decimal)
        Catch ex As Exception
            DataDec = vdecErrorVal
        End Try
    End Function
    ''' <summary>
    ''' Reads the OA number written by DataStr(DateTime). A number outside the OA range makes
    ''' FromOADate throw, and no fallback is returned here. Text that Val cannot read gives OA day
    ''' 0.
    ''' </summary>
    Friend Function DataDtm(ByVal vstrDataStr As String) As DateTime
        '       CREATES NEW Date INSTANCE FROM INVARIANT String

        DataDtm = Date.FromOADate(Val(vstrDataStr))
    End Function
    ''' <summary>
    ''' Reads the decimal code written by DataStr(Char). ChrW accepts -32768 to 65535 and throws
    ''' outside that range.
    ''' </summary>
    Friend Function DataChr(ByVal vstrDataStr As String) As Char
        '       RETURNS INVARIANT Char VALUE FROM INVARIANT String
        '       NO CONVERSION CHECKINGS MADE

        DataChr = ChrW(CInt(Val(vstrDataStr)))
    End Function

    ''' <summary>
    ''' Reads the integer written by DataStr(Color). The result always has alpha 255.
    ''' </summary>
    Friend Function DataCol(ByVal vstrDataStr As String) As Color
        '       CREATES NEW Color VALUE FROM INVARIANT String (JUST AN INTEGER, not EVERY INT NUM HAS COLOR)
        '       CALLED BY:       list of SQL functions

        DataCol = DataCol(DataInt(vstrDataStr))
    End Function
    ''' <summary>
    ''' FromOle reads the low byte as red, the next as green and the third as blue, and returns an
    ''' opaque colour. A value with the high bit set maps to a system colour.
    ''' </summary>
    Friend Function DataCol(ByVal vintDataInt As Integer) As Color
        '       RETURNS INVARIANT Color VALUE FROM INVARIANT Integer

        DataCol = System.Drawing.ColorTranslator.FromOle(vintDataInt)
    End Function

    'data functions casting to invariant string
    Friend Function DataStr(ByVal vblnBoolean As Boolean) As String
        '       RETURNS INVARIANT String FROM Boolean VALUE, in locale-independent format (True == "1" and False == "0")

        DataStr = IIfStr(vblnBoolean, "1", "0")
    End Function
    ''' <summary>
    ''' Str always writes "." as the decimal point and puts a leading space before non-negative
    ''' numbers. Trim removes that space: Str(5) is " 5" and becomes "5", while Str(-5) is already
    ''' "-5".
    ''' </summary>
    Friend Function DataStr(ByVal vbytNum As Byte) As String
        '       RETURNS INVARIANT String FROM Byte VALUE

        DataStr = Trim(Str(vbytNum))
    End Function
    Friend Function DataStr(ByVal vshoNum As Short) As String
        '       RETURNS INVARIANT String FROM Short VALUE

        DataStr = Trim(Str(vshoNum))
    End Function
    Friend Function DataStr(ByVal vintNum As Integer) As String
        '       RETURNS INVARIANT String FROM Integer VALUE

        DataStr = Trim(Str(vintNum))
    End Function
    Friend Function DataStr(ByVal vlngNum As Long) As String
        '       RETURNS INVARIANT String FROM Long VALUE

        DataStr = Trim(Str(vlngNum))
    End Function
    ''' <summary>
    ''' Single and Double values can be written in exponent form, such as "1E+20". Val reads that
    ''' form back, so DataSng and DataDbl read these strings back whatever the culture.
    ''' </summary>
    Friend Function DataStr(ByVal vsngNum As Single) As String
        '       RETURNS INVARIANT String FROM Single VALUE

        DataStr = Trim(Str(vsngNum))
    End Function
    Friend Function DataStr(ByVal vdblNum As Double) As String
        '       RETURNS INVARIANT String FROM Double VALUE

        DataStr = Trim(Str(vdblNum))
    End Function
    Friend Function DataStr(ByVal vdecNum As Decimal) As String
        '       RETURNS INVARIANT String FROM Decimal VALUE

        DataStr = Trim(Str(vdecNum))
    End Function
    ''' <summary>
    ''' The value is stored as its OA number, so DateTime.Kind is lost. Example: 06:00 of OA day 2
    ''' is written as "2.25".
    ''' </summary>
    Friend Function DataStr(ByVal vdtmDateTime As DateTime) As String
        '       RETURNS INVARIANT String FROM Date VALUE

        DataStr = Trim(Str(vdtmDateTime.ToOADate()))
    End Function
    ''' <summary>
    ''' Writes the decimal character code, so "A" becomes "65"; DataChr reads it back.
    ''' </summary>
    Friend Function DataStr(ByVal vchrChar As Char) As String
        '       RETURNS INVARIANT String FROM Char VALUE
        '       NO CONVERSION CHECKINGS ARE MADE

        ' *** VAR ***
        ' *** END VAR ***

        DataStr = Trim(Str(AscW(vchrChar)))
    End Function
    ''' <summary>
    ''' Alpha and colour names are lost, so DataCol on this string returns an opaque colour that can
    ''' compare unequal to the original even when R, G and B match.
    ''' </summary>
    Friend Function DataStr(ByVal vcolColor As Color) As String
        '       RETURNS an INVARIANT String pointing (one-to-one, but not unique) to the vcolColor Color : same String for same Color ARGB and vice-versa
        '       CALLED BY:       list of SQL functions


        DataStr = DataStr(DataInt(vcolColor))
    End Function
#End Region


    ' ===========================================================================
    '                             NUMERICAL STRING CONVERSION
    ' ===========================================================================


#Region "CONVERSION OF NUMERICAL VARIABLES into Strings (for screen/report display)"
    ''' <summary>
    ''' Only exactly 1 or -1 takes the singular; 0, 0.5 and 1.5 all take the plural.
    ''' </summary>
    Friend Function SingOrPl(ByVal vstrSingular As String, ByVal vstrPlural As String, ByVal vsngNum As Single) As String
        '       ASSIGNS SINGULAR/PLURAL BASED ON VALUE OF NUMBER

        SingOrPl = IIfStr(Math.Abs(vsngNum) = 1, vstrSingular, vstrPlural)
    End Function
#End Region


#End Region


    ' ===========================================================================
    '                            DATE CONVERSION
    ' ===========================================================================


#Region "DATE CONVERSION"
    ''' <summary>
    ''' This is OA date 0, not DateTime.MinValue. Negative OA dates are valid and compare earlier,
    ''' so code that uses this value as a "no date" marker must test it for equality, not by
    ''' ordering.
    ''' </summary>
    Friend Function DtmMinValue() As DateTime
        '       CREATES NEW DATE INSTANCE, STARTING FROM THE MINIMUM SUPPORTED OADATE, i.e. 0.0

        DtmMinValue = Date.FromOADate(0)
    End Function
    ''' <summary>
    ''' FromOADate throws ArgumentException outside the OA range. The fraction is the time of day,
    ''' so 1.5 is noon of day 1. For negative values the fraction still counts forward within the
    ''' day, so -1.25 is 06:00 of day -1.
    ''' </summary>
    Friend Function DtmOfDbl(ByVal vdblDouble As Double) As DateTime
        '       RETURNS VALID Datetime CORRESPONDING TO vdblDouble

        DtmOfDbl = Date.FromOADate(vdblDouble)
    End Function
    Friend Function DblOfDtm(ByVal vdtmDate As DateTime) As Double
        '       RETURNS DOUBLE REPRESENTATION OF A VALID DATE (vdtmDate)

        DblOfDtm = vdtmDate.ToOADate
    End Function
    ''' <summary>
    ''' A whole number gives midnight of that OA day.
    ''' </summary>
    Friend Function DtmOfInt(ByVal vintInteger As Integer) As DateTime
        '       RETURNS VALID DATE CORRESPONDING TO vintInteger

        DtmOfInt = Date.FromOADate(vintInteger)
    End Function
    ''' <summary>
    ''' Taking .Date first makes the OA value a whole number, so CInt never rounds. Without it, CInt
    ''' would round the time fraction half to even: noon of day 2 would give 2, but noon of day 3
    ''' would give 4.
    ''' </summary>
    Friend Function IntOfDtm(ByVal vdtmDate As DateTime) As Integer
        '       RETURNS Integer REPRESENTATION OF A DATE (vdtmDate):
        '       (i.e.: INTEGER PART OF Double OADATE (SO, IT IS > 0 AFTER 30/12/1899, ERR IF < -657434),
        '       SO WORKS INTO "Integer" RANGE UP TO BEYOND YEAR 30.000.000)

        IntOfDtm = CInt(vdtmDate.Date.ToOADate())
    End Function
#End Region


    ' ===========================================================================
    '                              STRING HANDLING
    ' ===========================================================================


#Region "STRING HANDLING"
    ''' <summary>
    ''' The comparison is binary, so case matters. An empty prefix always matches, and a prefix
    ''' longer than the text never does.
    ''' </summary>
    Friend Function StrBeginsWith(ByVal vstrIStr As String, ByVal vstrIBegin As String) As Boolean
        '       WAS: Function StrLeftCmp (IStr as string, IBegin as string ) binary
        '       YIELDS true if (left (ISTR, VBLEN(IBEGIN)) =IBEGIN) else false
        '       MAYBE INEFFICIENT IF LENGHT(IBEGIN)<LENGHT(ISTR)! BUT WITH 3-4 calls should not be a problem !
        '       CALLED at the moment only by _LoadSelectedFamily

        StrBeginsWith = (Left(vstrIStr, Len(vstrIBegin)) = vstrIBegin)
    End Function
    ''' <summary>
    ''' The same rules as StrBeginsWith apply at the end of the text.
    ''' </summary>
    Friend Function StrEndsWith(ByVal vstrIStr As String, ByVal vstrIEnd As String) As Boolean
        '       YIELDS true if (right (ISTR, LEN(IEND)) =IEND) else false
        '       CALLED at the moment only by doubledates functions

        StrEndsWith = (Right(vstrIStr, Len(vstrIEnd)) = vstrIEnd)
    End Function
    ''' <summary>
    ''' Only the time part is shown, and the whole day number is ignored. Example: 0.75 is 18:00,
    ''' shown with the culture's short time pattern.
    ''' </summary>
    Friend Function CultStrOfTime(ByVal vdblTime As Double) As String
        '       THIS FUNCTION CONVERTS A hh:mm:ss TIME double OADATE INTO A CULTURAL HH:MM:SS String
        '       CALLED BY:      user functions

        CultStrOfTime = Date.FromOADate(vdblTime).ToShortTimeString()
    End Function
    Friend Function CultStrOfTime(ByVal vdtmDate As DateTime) As String
        '       THIS FUNCTION CONVERTS A hh:mm:ss TIME double OADATE INTO A CULTURAL HH:MM:SS String
        '       CALLED BY:      user functions

        CultStrOfTime = vdtmDate.ToShortTimeString()
    End Function
    ''' <summary>
    ''' Examples: (7, 3) gives "007", (12345, 3) gives "12345", and (12345, 3, False) gives "345",
    ''' dropping the leading digits.
    ''' </summary>
    Friend Function CultStrDigits(ByVal vintNum As Integer, ByVal vintNDigits As Integer, _
     Optional ByVal vblnAllowLongerNums As Boolean = True) As String
        '       RETURNS A CULTURE-SENSITIVE String REPRESENTATION OF THE DIGITS OF vshoNum,
        '       WITH GIVEN LENGTH, OR WITH A MIMIMUM LENGTH (OR EXACTLY, BY CHANGING TO THE RIGHT),
        '       IF EXACTLY IS REQUIRED AND vshoNum >= 10^vshoNDigits, IT RETURNS vshoNum
        '       CALLED BY: LastConnection ONLYSCREEN function

        ' *** VAR ***
        Dim strRes As String

        ' *** END VAR ***

        strRes = CultStr(vintNum, False)
        If strRes.Length > vintNDigits Then
            If vblnAllowLongerNums Then
                CultStrDigits = strRes
            Else
                CultStrDigits = Right(strRes, vintNDigits)
            End If
        Else
            CultStrDigits = New String("0"c, vintNDigits - strRes.Length) & strRes
        End If
    End Function
    'data functions casting to invariant string
    Friend Function DataStrDigits(ByVal vintNum As Integer, ByVal vintNDigits As Integer, _
     Optional ByVal vblnAllowLongerNums As Boolean = True) As String
        '       RETURNS A SEPARATOR-SEPARATED INVARIANT String REPRESENTATION OF THE DIGITS OF vshoNum,
        '       WITH GIVEN LENGTH, OR WITH A MIMIMUM LENGTH (OR EXACTLY, BY CHANGING TO THE RIGHT),
        '       IF EXACTLY IS REQUIRED AND vshoNum >= 10^vshoNDigits, IT RETURNS vshoNum

        ' *** VAR ***
        Dim strRes As String

        ' *** END VAR ***

        strRes = DataStr(vintNum)
        ' ReverseDate and ReverseTime rely on this padding to keep every field the same width, so
        ' (5, 2) gives "05".
        If strRes.Length > vintNDigits Then
            If vblnAllowLongerNums Then
                DataStrDigits = strRes
            Else
                DataStrDigits = Right(strRes, vintNDigits)
            End If
        Else
            DataStrDigits = New String("0"c, vintNDigits - strRes.Length) & strRes
        End If
    End Function
    Friend Function DataStrDigits(ByVal vlngNum As Long, ByVal vintNDigits As Integer, _
     Optional ByVal vblnAllowLongerNums As Boolean = True) As String
        '       RETURNS A SEPARATOR-SEPARATED INVARIANT String REPRESENTATION OF THE DIGITS OF vshoNum,
        '       WITH GIVEN LENGTH, OR WITH A MIMIMUM LENGTH (OR EXACTLY, BY CHANGING TO THE RIGHT),
        '       IF EXACTLY IS REQUIRED AND vshoNum >= 10^vshoNDigits, IT RETURNS vshoNum

        ' *** VAR ***
        Dim strRes As String

        ' *** END VAR ***

        strRes = DataStr(vlngNum)
        If strRes.Length > vintNDigits Then
            If vblnAllowLongerNums Then
                DataStrDigits = strRes
            Else
                DataStrDigits = Right(strRes, vintNDigits)
            End If
        Else
            DataStrDigits = New String("0"c, vintNDigits - strRes.Length) & strRes
        End If
    End Function
    ''' <summary>
    ''' The cut range is inclusive at both ends. vintCutFrom must be at least 1 and vintCutTo at
    ''' least 0, or Left or Mid throws. Example: ("abcdef", 2, 4) gives "a" &amp; "ef" = "aef",
    ''' while ("abcdef", 3, 2) removes nothing.
    ''' </summary>
    Friend Function StrWithoutMid(ByVal vstrText As String, ByVal vintCutFrom As Integer, ByVal vintCutTo As Integer) As _
     String
        '       RETURNS A Left ONLY STRING
        '       WORKS LIKE Mid BUT RETURNS A SORT OF STRING WITHOUT Mid: if vintCutFrom = vintCutTo,
        '       RETURNS THE ENTIRE vstrText STRING WITHOUT CHARACTER AT POSITION vintCutFrom
        '       Left(vstrText,vintCutFrom-1) + Mid(vstrtext,vintcutTo+1) (no overlapping)
        '       CALLED BY:       other string functions

        StrWithoutMid = Left(vstrText, vintCutFrom - 1) & Mid(vstrText, vintCutTo + 1)
        'NUM_SEP is not overlapping, so VBlen(vstrSeparator) = Len(vstrSeparator) - 1,
        ' in particular: vintCutFrom = vintCutTo + 1 corresponds to the separator to next element
        ' important: "unoverlapping" num sep allow to identify numeric elements: in fact ocx elements can be infinite!
    End Function
#End Region


    ' ===========================================================================
    '                           GENERAL VARIABLE HANDLING
    ' ===========================================================================


#Region "GENERAL VARIABLE HANDLING (switching, watching for truth, ...)"
    '-------------------------
    ' Swaps values of two variables
    ' IN/OUT    rxxxValue1      variable to allocate value2
    '           rxxxValue2      variable to allocate value1
    'CALLED BY:       user defined functions
    '-------------------------

    Friend Sub SwapBln(ByRef rblnValue1 As Boolean, ByRef rblnValue2 As Boolean)
        ' *** VAR ***
        Dim blnTemp As Boolean
        ' *** VAR ***

        blnTemp = rblnValue1
        rblnValue1 = rblnValue2
        rblnValue2 = blnTemp
    End Sub
    Friend Sub SwapInt(ByRef rintValue1 As Integer, ByRef rintValue2 As Integer)
        ' *** VAR ***
        Dim intTemp As Integer
        ' *** VAR ***


        intTemp = rintValue1
        rintValue1 = rintValue2
        rintValue2 = intTemp
    End Sub
    Friend Sub SwapSho(ByRef rshoValue1 As Short, ByRef rshoValue2 As Short)
        ' *** VAR ***
        Dim shoTemp As Short
        ' *** VAR ***


        shoTemp = rshoValue1
        rshoValue1 = rshoValue2
        rshoValue2 = shoTemp
    End Sub
    Friend Sub SwapSng(ByRef rsngValue1 As Single, ByRef rsngValue2 As Single)
        ' *** VAR ***
        Dim sngTemp As Single
        ' *** VAR ***


        sngTemp = rsngValue1
        rsngValue1 = rsngValue2
        rsngValue2 = sngTemp
    End Sub
    Friend Sub SwapDbl(ByRef rdblValue1 As Double, ByRef rdblValue2 As Double)
        ' *** VAR ***
        Dim dblTemp As Double
        ' *** VAR ***

        dblTemp = rdblValue1
        rdblValue1 = rdblValue2
        rdblValue2 = dblTemp
    End Sub
    Friend Sub SwapStr(ByRef rstrStr1 As String, ByRef rstrStr2 As String)
        '       swaps values of two strings
        'CALLED by:  user defined functions

        ' *** VAR ***
        Dim strTemp As String
        ' *** END VAR ***


        strTemp = rstrStr1
        rstrStr1 = rstrStr2
        rstrStr2 = strTemp
    End Sub

    ''' <summary>
    ''' Returns True only when vintCurPos lies between an opening and a closing tag. Two things must
    ''' hold: the nearest opening tag searching back from vintCurPos has no closing tag after it up
    ''' to vintCurPos, and the first closing tag at or after vintCurPos comes before any new opening
    ''' tag. vintCurPos must be at least 1.
    ''' </summary>
    Friend Function TagsEmbracePos(ByVal vstrText As String, ByVal vintCurPos As Integer, ByVal vstrSfTag As String, ByVal vstrSfTagE As String) As Boolean
        '       WAS TRUE BASIC FUNCTION: Function A_TagsEmbracePos (text as string, curPos as integer) binary
        '       WAS TRUE BASIC FUNCTION: Function A_AllInvEmbracePos(text as string, curPos as integer) binary as well

        ' *** VAR ***
        Dim intOpHmPos As Integer
        Dim intClHmPos As Integer
        ' *** END VAR ***

        TagsEmbracePos = False
        ' Example: text "a<b>cd</b>e" with tags "<b>" and "</b>" at position 5. The opening tag is
        ' at 2, there is no closing tag before 5, the closing tag is at 7 and no opening tag
        ' follows 5, so the result is True.
        intOpHmPos = InStrRev(vstrText, vstrSfTag, vintCurPos)
        If intOpHmPos > 0 Then
            intClHmPos = InStrRev(vstrText, vstrSfTagE, vintCurPos)
            If intClHmPos = 0 Or intClHmPos < intOpHmPos Then
                ' The two variables are reused from here on: intOpHmPos holds the closing tag
                ' found going forward and intClHmPos the next opening tag.
                intOpHmPos = InStr(vintCurPos, vstrText, vstrSfTagE)
                If intOpHmPos > 0 Then
                    intClHmPos = InStr(vintCurPos, vstrText, vstrSfTag)
                    If intClHmPos = 0 Or intClHmPos > intOpHmPos Then
                        TagsEmbracePos = True
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Each flag ORs one FontStyle bit onto Regular (0), so all four False give Regular.
    ''' </summary>
    Friend Function FontStyleOfBln(ByVal blnBold As Boolean, ByVal blnItalic As Boolean, ByVal blnUnderline As Boolean, ByVal blnStrikeout As Boolean) As FontStyle
        '       CREATES FONTSTYLE INSTANCE FROM FOUR BOOLEAN VARIABLES

        ' *** VAR ***
        Dim ftsFontStyle As FontStyle
        ' *** END VAR ***

        ftsFontStyle = FontStyle.Regular
        If blnBold Then ftsFontStyle = ftsFontStyle Or FontStyle.Bold
        If blnItalic Then ftsFontStyle = ftsFontStyle Or FontStyle.Italic
        If blnUnderline Then ftsFontStyle = ftsFontStyle Or FontStyle.Underline
        If blnStrikeout Then ftsFontStyle = ftsFontStyle Or FontStyle.Strikeout

        FontStyleOfBln = ftsFontStyle
    End Function
#End Region


    ' ===========================================================================
    '                             SPECIAL FEATURES
    ' ===========================================================================


#Region "SPECIAL FEATURES"


    ' ===========================================================================
    '                         INTERFACE-KERNEL INTERACTION
    ' ===========================================================================


#Region "INTERFACE-KERNEL INTERACTION (change state, ...)"
    ''' <summary>
    ''' The counter saturates at Integer.MaxValue. Without the test, adding 1 at that value raises
    ''' OverflowException under VB's default overflow checking, so the counter stays at the maximum
    ''' instead.
    ''' </summary>
    Friend Sub IncrWithoutOverflow(ByRef rintCounter As Integer)
        '       INCREMENT INTEGER (NORMALLY Stepcounter IN MODULE A_Interface), USED TO CREATE A NEW STEP TO SAVE PSEUDOVARIABLES
        '       IF MORETHAN(MAXINT) STEPS ARE RECORDED IN THE SAME SERIES / RERUN,
        '       STEPCOUNTER STOPS INCREMENTING AND STAYS AT MAXLEN

        If rintCounter < Integer.MaxValue Then rintCounter = rintCounter + 1
    End Sub
#End Region


    ' ===========================================================================
    '                             INTERFACE-SCREEN
    ' ===========================================================================


#Region "INTERFACE-SCREEN"
    ''' <summary>
    ''' Fields run from largest to smallest at fixed widths (year 4 digits, month 2, day 2, joined
    ''' by "_"), so the stamps sort by text in time order and suit file names. DateTime.Year never
    ''' exceeds 9999, so the year stays at 4 digits. With time included, the ReverseTime part
    ''' follows a fourth "_". The default vblnUseSepCharForTime = False gives "hhmmss".
    ''' </summary>
    Friend Function ReverseDate( _
     ByVal vdtmDate As DateTime, Optional ByVal vblnIncludeTime As Boolean = False, _
     Optional ByVal vblnUseSepCharForTime As Boolean = False) As String
        ' ReverseDate ,usually called with vdtmDate = Now and vblnIncludeTime = True, converts vdtmDate into a YYYY-MM-DD_HH-MM-SS String
        ' IN: vdtmDate as DateTime, vblnIncludeTime as Boolean, vblnUseSepCharForTime as Boolean
        ' OUT: ReverseDate as String
        ' CALLED BY: SysStateAddMemoryStep in Ochre.modSysState

        If vblnIncludeTime Then
            ReverseDate = _
             DataStrDigits(vdtmDate.Year, 4) & "_" & _
             DataStrDigits(vdtmDate.Month, 2) & "_" & _
             DataStrDigits(vdtmDate.Day, 2) & "_" & _
             ReverseTime(vdtmDate, vblnUseSepCharForTime)
        Else
            ReverseDate = _
             DataStrDigits(vdtmDate.Year, 4) & "_" & DataStrDigits(vdtmDate.Month, 2) & "_" & DataStrDigits(vdtmDate.Day, 2)
        End If
    End Function

    ''' <summary>
    ''' The hour is 0 to 23. Example for 09:05:07.042 with milliseconds: with both separators on the
    ''' result is "09_05_07_042", and with both off it is "090507042". The "_" before the
    ''' milliseconds depends only on vblnUseSepCharForMs, which defaults to True, so the default
    ''' with milliseconds is "090507_042".
    ''' </summary>
    Friend Function ReverseTime( _
     ByVal vdtmDate As DateTime, Optional ByVal vblnUseSepChar As Boolean = False, Optional ByVal vblnIncludeMilliseconds As Boolean = False, _
     Optional ByVal vblnUseSepCharForMs As Boolean = True) As String
        ' ReverseTime , usually called with vdtmDate = Now, converts vdtmDate into a HH-MM-SS String, and maybe the added milliseconds if required
        ' IN: vdtmDate as DateTime, vblnUseSepChar as Boolean, vblnIncludeMilliseconds as Boolean
        ' OUT: ReverseTime as String
        ' CALLED BY: ReverseDate in modCommonvar, SysStateAddMemoryStep in Ochre.modSysState

        ' *** VAR ***
        Dim strMs As String

        ' *** VAR ***

        If vblnIncludeMilliseconds Then
            strMs = IIfStr(vblnUseSepCharForMs, "_", "") & _
             DataStrDigits(vdtmDate.Millisecond, 3)
        Else
            strMs = ""
        End If

        If vblnUseSepChar Then
            ReverseTime = _
             DataStrDigits(vdtmDate.Hour, 2) & "_" & _
             DataStrDigits(vdtmDate.Minute, 2) & "_" & _
             DataStrDigits(vdtmDate.Second, 2) & strMs
        Else
            ReverseTime = _
             DataStrDigits(vdtmDate.Hour, 2) & DataStrDigits(vdtmDate.Minute, 2) & _
             DataStrDigits(vdtmDate.Second, 2) & strMs
        End If
    End Function
#End Region
#End Region


End Module

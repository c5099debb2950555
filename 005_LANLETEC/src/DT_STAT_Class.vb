''' <summary>
''' Computes one summary over the attribute KOLNAAM of every child of DATANODE and returns it as
''' display text; Label gives the matching caption. MODE selects count, mean, maximum, minimum or
''' sample standard deviation. Empty attribute values are skipped, and a single non-numeric value
''' makes the whole result "NONUM". A comma is turned into a point before Val, because Val only
''' reads a point as the decimal separator.
''' </summary>
Public Class DT_STAT_Class
    Const MES As String = "NONUM"
    Function Stat(MODE As String, KOLNAAM As String, DATANODE As Xml.XmlElement) As String
        Dim VGT As Double, WGT As Double
        Dim XC As Xml.XmlElement

        Dim T As String, TE As Integer, W As Double, FIRST As Boolean
        Dim LIJST As New Collection

        ' Checked before MODE, so an empty node gives "Geen items" even for TEL or an unknown
        ' mode.
        If DATANODE.ChildNodes.Count = 0 Then Return "Geen items"

        FIRST = True


        Select Case MODE
            ' Counts every child, including those whose attribute is empty.
            Case "TEL" : Return CStr(DATANODE.ChildNodes.Count)
            Case "GEM"
                VGT = 0 : TE = 0
                For Each XC In DATANODE.ChildNodes
                    T = XC.GetAttribute(KOLNAAM)
                    If T = "" Then Continue For
                    ' IsNumeric is tested on the raw text. Example: "2,5" passes, is rewritten to
                    ' "2.5", and Val reads 2.5.
                    If Not IsNumeric(T) Then Return MES
                    T = T.Replace(",", ".")
                    VGT += Val(T) : TE += 1
                Next
                If TE = 0 Then Return "0"
                VGT /= TE
                ' Values 1, 2 and 2 give 5/3, which rounds to 1.67. CStr formats with the current
                ' culture.
                VGT = Math.Round(VGT, 2)
                T = CStr(VGT)
                Return T
            Case "MAX" : TE = -1
                For Each XC In DATANODE.ChildNodes
                    T = XC.GetAttribute(KOLNAAM)
                    If T = "" Then Continue For
                    If Not IsNumeric(T) Then Return MES
                    T = T.Replace(",", ".")
                    W = Val(T)
                    ' The first non-empty value seeds the running maximum. If every value is
                    ' empty, VGT keeps its default and the result is "0".
                    If FIRST Then
                        VGT = W : FIRST = False
                    Else
                        If W > VGT Then VGT = W
                    End If
                Next
                T = CStr(VGT)
                Return T

            Case "MIN" : TE = -1
                For Each XC In DATANODE.ChildNodes
                    T = XC.GetAttribute(KOLNAAM)
                    If T = "" Then Continue For
                    If Not IsNumeric(T) Then Return MES
                    T = T.Replace(",", ".")
                    W = Val(T)
                    If FIRST Then
                        VGT = W : FIRST = False
                    Else
                        If W < VGT Then VGT = W
                    End If
                Next
                T = CStr(VGT)
                Return T
            Case "STD"
                VGT = 0 : TE = 0
                For Each XC In DATANODE.ChildNodes
                    T = XC.GetAttribute(KOLNAAM)
                    If T = "" Then Continue For
                    If Not IsNumeric(T) Then Return MES
                    T = T.Replace(",", ".")
                    W = Val(T)
                    VGT += W : TE += 1
                    LIJST.Add(W)
                Next
                VGT /= TE
                If TE < 2 Then Return "INVALID"
                'StDev := Sqrt(Sum((Value[i] - Avg) ^ 2) / (Count - 1)); INVALID with fewer than 2 values
                WGT = 0
                For Each W In LIJST
                    WGT += (W - VGT) * (W - VGT)
                Next
                ' Sample deviation: for values 1, 2 and 3 the mean is 2, the squared deviations
                ' sum to 2, and Sqrt(2 / 2) gives "1".
                VGT = Math.Sqrt(WGT / (TE - 1))
                VGT = Math.Round(VGT, 2)
                T = CStr(VGT)
                Return T
        End Select

        ' Reached only for a MODE that none of the cases handles.
        Return "?"
    End Function
    ''' <summary>
    ''' Dutch captions for the same MODE codes that Stat accepts; any other code gives "?".
    ''' </summary>
    Function Label(MODE As String) As String
        Select Case MODE
            Case "TEL" : Return "Aantal"
            Case "GEM" : Return "Gemiddelde"
            Case "MAX" : Return "Maxima"
            Case "MIN" : Return "Minima"
            Case "STD" : Return "StDev"
        End Select

        Return "?"
    End Function
End Class

' Converts SortedLists to and from XML text with one N element per entry, holding the key in K and
' the value in V. It also indexes child elements by an attribute and expands word lists into all
' combinations. Range text such as 0TOT18;18TOT40 becomes numeric bounds, and a value can then be
' matched to its range by position.
Imports System.Xml

Public Class XMLPLUSClass
    ''' <summary>
    ''' Entries are written in sorted key order, attribute text is escaped by XmlDocument, and
    ''' InnerXml includes the declaration and the empty doctype.
    ''' </summary>
    Public Function SortedList2S(ByVal D As SortedList) As String
        Dim TOUT As String
        TOUT = "<?xml version=""1.0""?><!DOCTYPE XML[]><XML></XML>"

        'loop de lijst door en stop
        Dim KEY As String
        Dim VAL As String
        Dim xml As New XmlDocument()
        xml.LoadXml(TOUT)
        Dim oElement As XmlElement
        Dim ROOT As XmlElement = xml.DocumentElement
        For Each KEY In D.Keys
            oElement = xml.CreateElement("N")
            oElement.SetAttribute("K", KEY)
            VAL = D(KEY)
            oElement.SetAttribute("V", VAL)
            ROOT.AppendChild(oElement)
        Next
        VAL = xml.InnerXml
        Return VAL
    End Function

    ''' <summary>
    ''' Empty text gives Nothing, not an empty list. A child without K or V yields "", and a
    ''' repeated K makes Add throw.
    ''' </summary>
    Public Function S2SortedList(ByVal RAW As String) As SortedList
        Dim OUTC As New SortedList
        If (RAW = "") Then
            Return Nothing
        End If
        Dim xml As New XmlDocument()
        xml.XmlResolver = Nothing
        xml.LoadXml(RAW)
        Dim ROOT As XmlElement = xml.DocumentElement

        Dim xN As XmlElement
        Dim KEY, VAL As String
        For Each xN In ROOT.ChildNodes
            KEY = xN.GetAttribute("K")
            VAL = xN.GetAttribute("V")
            OUTC.Add(KEY, VAL)
        Next
        Return OUTC
    End Function

    ''' <summary>
    ''' A single child without the attribute makes the whole result Nothing, and a repeated
    ''' attribute value makes Add throw.
    ''' </summary>
    Public Function GetSortedListFromXML(ByVal NODE As XmlElement, ByVal Attribute As String) As SortedList
        Dim S As New SortedList
        Dim X As XmlElement
        Dim K As String
        For Each X In NODE.ChildNodes
            'elke childnode moet een attribute have K
            If Not X.HasAttribute(Attribute) Then
                'zo niet dan een fout
                Return Nothing
            End If
            K = X.GetAttribute(Attribute)
            S.Add(K, X)
        Next
        Return S
    End Function

    ''' <summary>
    ''' Words are escaped in the caller's own lists, % to %% before ; to %C, so the added % is not
    ''' doubled. They are then crossed and joined with ';': [[a,b],[x,y;z]] gives a;x, a;y%Cz, b;x,
    ''' b;y%Cz. Any empty list gives an empty result.
    ''' </summary>
    Public Function GetConcatenateWoorden(ByVal LIJSTIN As List(Of List(Of String))) As List(Of String)
        Dim IDX As Integer
        Dim SUBIDX As Integer
        Dim LW1 As Integer
        Dim TEL As Integer
        Dim LEVEL1, LEVELI As List(Of String)
        Dim DELIMLVSTR1, DELIMLVSTRI, COMBDELIMSTR As String
        Dim WLEVEL1, WLEVEL2 As List(Of String)

        Dim VW1 As String
        'alles vervangen
        TEL = LIJSTIN.Count

        For IDX = 0 To TEL - 1
            LEVEL1 = LIJSTIN(IDX)
            LW1 = LEVEL1.Count
            For SUBIDX = 0 To LW1 - 1
                VW1 = LEVEL1(SUBIDX)
                VW1 = VW1.Replace("%", "%%")
                VW1 = VW1.Replace(";", "%C")
                LEVEL1(SUBIDX) = VW1
            Next
        Next
        'klaar voor combinatie
        WLEVEL1 = New List(Of String)
        WLEVEL2 = New List(Of String)
        WLEVEL1.Clear()
        'de eerste laag gewoon overzetten
        LEVEL1 = LIJSTIN(0)

        For Each DELIMLVSTR1 In LEVEL1
            WLEVEL1.Add(DELIMLVSTR1)
        Next
        'IN STAP 2 gaan we de vermenigvuldiging uitvoeren
        For IDX = 1 To TEL - 1
            WLEVEL2.Clear()
            LEVELI = LIJSTIN(IDX)
            For Each DELIMLVSTR1 In WLEVEL1
                'en dan nu elke itemHIER LEVEL2
                For Each DELIMLVSTRI In LEVELI
                    COMBDELIMSTR = DELIMLVSTR1 & ";" & DELIMLVSTRI
                    WLEVEL2.Add(COMBDELIMSTR)
                Next
            Next
            'klaar voor een nieuwe cyclus
            WLEVEL1.Clear()
            For Each DELIMLVSTR1 In WLEVEL2
                WLEVEL1.Add(DELIMLVSTR1)
            Next

        Next
        'klaar 
        Return WLEVEL1

    End Function

    ''' <summary>
    ''' Each part must give exactly two numbers with lower &lt; upper. No lower bound may be below
    ''' the previous upper bound, starting from -10000. So 0TOT18;18TOT40 gives [[0,18],[18,40]],
    ''' while 0TOT20;18TOT40 returns Nothing.
    ''' </summary>
    Public Function GetNUMCATindexLOAD(ByVal strNUMCAT As String) As List(Of List(Of Double))
        Dim lijst As New List(Of List(Of Double))
        Dim CATITEM As List(Of Double)
        Dim V1, V2, VOUD As Double

        VOUD = -10000
        Dim P() As String = strNUMCAT.Split(";")
        For Each S In P
            'bvb 0TOT18
            Dim Q As String = S.Replace("TOT", "T")
            Dim R() As String = Q.Split("T")
            If R.Length <> 2 Then
                MsgBox(strNUMCAT & " is verkeerd")
                Return Nothing
            End If
            If Not (IsNumeric(R(0)) And IsNumeric(R(1))) Then
                MsgBox(strNUMCAT & " is verkeerd")
                Return Nothing
            End If
            V1 = R(0)
            V2 = R(1)
            If (V1 >= V2) Then
                MsgBox(strNUMCAT & " getal volgorde is verkeerd")
                Return Nothing
            End If
            If (V1 < VOUD) Then
                MsgBox(strNUMCAT & " getal volgorde is verkeerd")
                Return Nothing
            End If
            VOUD = V2
            CATITEM = New List(Of Double)
            CATITEM.Add(R(0))
            CATITEM.Add(R(1))
            lijst.Add(CATITEM)
        Next
        Return lijst
    End Function

    ''' <summary>
    ''' Ranges exclude the lower and include the upper bound and are tried in order. The result is
    ''' the 1-based position as text, or "-1": with the default categories, 18 gives "1", 18.5 gives
    ''' "2" and 0 gives "-1".
    ''' </summary>
    Public Function GetNUMCATIndex(ByVal COL As List(Of List(Of Double)), ByVal WAARDE As Double) As String
        Dim IDX As Integer
        For IDX = 0 To COL.Count - 1
            'af naar waarde<= einde
            Dim ITEM As List(Of Double) = COL(IDX)
            If WAARDE > ITEM(0) And WAARDE <= ITEM(1) Then
                'is in deze range dus index terug geven
                Return IDX + 1 'ordering
            End If
        Next

        Return -1
    End Function

End Class

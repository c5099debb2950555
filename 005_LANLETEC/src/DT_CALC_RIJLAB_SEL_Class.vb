Imports System.Xml
''' <summary>
''' A selection dialog for the row labels of a pivot table. RIJLABEL's child elements are the
''' candidate categories: each has a text in K and a selection flag S set to "T" or "F". Every
''' rebuild of the panel pan clears it and stacks one button per listed child, tags the button with
''' that child, and wires it to CAT_click, which flips S and the button color. Filtering,
''' select/deselect all and numeric category generation are the ways to rebuild. The caller sets
''' RIJLABELS, RIJLABEL, DRAAITABELsource and NOCOLOR before showing the form, and reads RSTATUS
''' after it closes.
''' </summary>
Public Class DT_CALC_RIJLAB_SEL_Class
    ''' <summary>
    ''' RIJLABELS only receives the CATEGORIE attribute; RIJLABEL is the element whose children
    ''' become buttons and which GENNUMCAT rewrites.
    ''' </summary>
    Public RIJLABELS, RIJLABEL As Xml.XmlElement
    Public DRAAITABELsource As Xml.XmlDocument

    Enum RSTATUS_SEL
        IDLE
        CATEGORIE
        OK
        CANCEL
    End Enum
    ''' <summary>
    ''' Stays IDLE when the form is closed by any way other than the OK or category buttons.
    ''' </summary>
    Public RSTATUS As RSTATUS_SEL = RSTATUS_SEL.IDLE
    ''' <summary>
    ''' Back color of an unselected button. If the caller never sets it, it is the empty Color.
    ''' </summary>
    Public NOCOLOR As Color

    Private Sub butOK_Click(sender As Object, e As EventArgs) Handles butOK.Click
        RSTATUS = RSTATUS_SEL.OK
        Close()
    End Sub
    Private Sub butCATEGORIE_Click(sender As Object, e As EventArgs) Handles butCATEGORIE.Click
        Dim sel As New FENVONEX.SELECTClass
        sel.Go("|Selecteer categorieen|Selecteer ALLE data", "Maak een keuze", False)
        ' Index 0 sets CATEGORIE to "T" and 1 sets it to "F". Any other index leaves the attribute
        ' as it was but still closes with status CATEGORIE.
        Select Case sel.Go_SelectedIndex
            Case 0 : RIJLABELS.SetAttribute("CATEGORIE", "T")
            Case 1 : RIJLABELS.SetAttribute("CATEGORIE", "F")
            Case 2
        End Select

        RSTATUS = RSTATUS_SEL.CATEGORIE
        Close()
    End Sub

    Public Sub CAT_click(sender As Object, e As EventArgs)
        Dim sel As New FENVONEX.SELECTClass
        Dim S, T As String
        Dim but As Button = CType(sender, Button)
        T = CType(but.Tag, Xml.XmlElement).GetAttribute("S")
        ' Anything other than "T", including a missing attribute read as "", counts as unselected,
        ' so the first click always selects.
        If T = "T" Then
            S = "F"
            but.BackColor = NOCOLOR
        Else
            S = "T"
            but.BackColor = Color.Bisque
        End If
        CType(but.Tag, Xml.XmlElement).SetAttribute("S", S)
    End Sub

    ''' <summary>
    ''' Shows only the children whose K contains at least one space-separated word of the filter
    ''' (ordinal, case-sensitive), and marks exactly those as selected. Example: filter "ab cd"
    ''' keeps K "xabx" with S "T" and hides "xyz" with S "F". An empty filter has no non-empty word,
    ''' so every child is deselected and no button is shown.
    ''' </summary>
    Private Sub txtFILTER_TextChanged(sender As Object, e As EventArgs) Handles txtFILTER.TextChanged
        Dim X As Button, XM As XmlElement
        Dim Y As Integer = 0
        Dim TXTX As String = txtFILTER.Text
        Dim TX As String
        Dim FN() As String = TXTX.Split(" ")
        Dim J As Boolean
        pan.Controls.Clear()

        For Each XM In RIJLABEL.ChildNodes
            TXTX = XM.GetAttribute("K")
            ' Reset first, so a child the filter hides ends up deselected rather than keeping an
            ' old "T".
            XM.SetAttribute("S", "F")
            J = False
            For Each TX In FN
                If TX <> "" Then
                    If TXTX.Contains(TX) Then J = True
                End If
            Next
            If J Then
                X = New Button
                X.Height = G.BUTHEIGHT
                ' Buttons are 30 pixels narrower than the panel and stacked from top 0, each
                ' BUTHEIGHT below the previous one.
                X.Width = pan.Width - 30
                X.Top = Y
                X.Tag = XM
                Y += G.BUTHEIGHT
                X.Text = TXTX
                XM.SetAttribute("S", "T")
                X.BackColor = Color.Bisque

                pan.Controls.Add(X)
                AddHandler X.Click, AddressOf CAT_click
            End If

        Next
    End Sub
    ''' <summary>
    ''' Rebuilds the panel with every child, whether or not a filter is active, and sets every S to
    ''' "T" (ALL) or "F" together with the matching color.
    ''' </summary>
    Sub SelectAll(ALL As Boolean)
        Dim X As Button, XM As XmlElement
        Dim Y As Integer = 0, TXTX As String

        pan.Controls.Clear()
        For Each XM In RIJLABEL.ChildNodes
            TXTX = XM.GetAttribute("K")
            X = New Button
            X.Height = G.BUTHEIGHT
            X.Width = pan.Width - 30
            X.Top = Y
            X.Tag = XM
            Y += G.BUTHEIGHT
            X.Text = TXTX
            If ALL Then
                XM.SetAttribute("S", "T")
                X.BackColor = Color.Bisque
            Else
                XM.SetAttribute("S", "F")
                X.BackColor = NOCOLOR
            End If

            pan.Controls.Add(X)
            AddHandler X.Click, AddressOf CAT_click

        Next

    End Sub

    Private Sub butSELECTALL_Click(sender As Object, e As EventArgs) Handles butSELECTALL.Click
        SelectAll(True)
    End Sub

    Private Sub butDESELECTALL_Click(sender As Object, e As EventArgs) Handles butDESELECTALL.Click
        SelectAll(False)
    End Sub

    ''' <summary>
    ''' Stores the range spec under RIJLABEL's K, both in NUMCATS and in the shared U.NUMCATS, and
    ''' also on the NUMCAT attribute. It then replaces all children with CAT elements built from the
    ''' pairs that GetNUMCATindexLOAD returns. K counts 1, 2, 3…, KMIN is item 0 and KMAX is item 1.
    ''' A first pair (0, 11) gives K "1" and the button text "1(0TOT11)".
    ''' </summary>
    Private Sub GENNUMCAT(TLABELS As String, NUMCATS As SortedList)
        Dim LALL As List(Of List(Of Double)), LAB As List(Of Double), VAL As String
        Dim K As Integer = 0, KM As String, XC As XmlElement
        KM = RIJLABEL.GetAttribute("K")
        NUMCATS.Item(KM) = TLABELS
        FENVONEX.G.U.NUMCATS = NUMCATS
        RIJLABEL.SetAttribute("NUMCAT", TLABELS)
        LALL = FENVONEX.G.XMLPLUS.GetNUMCATindexLOAD(TLABELS)
        ' The children are removed before the Nothing check, so a Nothing result leaves RIJLABEL
        ' empty and does not rebuild the panel.
        While RIJLABEL.ChildNodes.Count > 0 : RIJLABEL.RemoveChild(RIJLABEL.FirstChild) : End While
        If IsNothing(LALL) Then Exit Sub
        For Each LAB In LALL
            K += 1 : KM = K

            XC = DRAAITABELsource.CreateElement("CAT")
            RIJLABEL.AppendChild(XC)
            XC.SetAttribute("K", KM)
            VAL = LAB.Item(0) : XC.SetAttribute("KMIN", VAL)
            VAL = LAB.Item(1) : XC.SetAttribute("KMAX", VAL)

        Next

        Dim X As Button, XM As XmlElement
        Dim Y As Integer = 0, TXTX As String
        pan.Controls.Clear()
        For Each XM In RIJLABEL.ChildNodes
            TXTX = XM.GetAttribute("K") & "(" & XM.GetAttribute("KMIN") & "TOT" & XM.GetAttribute("KMAX") & ")"
            X = New Button
            X.Height = G.BUTHEIGHT
            X.Width = pan.Width - 30
            X.Top = Y
            X.Tag = XM
            Y += G.BUTHEIGHT
            X.Text = TXTX
            XM.SetAttribute("S", "T")
            X.BackColor = Color.Bisque

            pan.Controls.Add(X)
            AddHandler X.Click, AddressOf CAT_click

        Next

    End Sub

    ''' <summary>
    ''' Yes edits the current NUMCAT text. No lists the stored specs as "|key=value" and takes the
    ''' text after the first "=" of the chosen entry. An empty choice aborts.
    ''' </summary>
    Private Sub butGENNUMCAT_Click(sender As Object, e As EventArgs) Handles butGENNUMCAT.Click
        'generated het systeem
        Dim sel As New FENVONEX.SELECTClass
        Dim txt, K, V As String
        Dim TX() As String

        Dim NUMCATS As SortedList

        Dim VALUE As String
        txt = RIJLABEL.GetAttribute("NUMCAT")
        NUMCATS = FENVONEX.G.U.NUMCATS
        If MsgBox("wilt u deze reeks: <" & txt & "> aanpassen(=JA) of een bestaande opzoeken(=NEEN)?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
            txt = ""
            For Each K In NUMCATS.Keys
                V = NUMCATS.Item(K)
                txt &= "|" & K & "=" & V
            Next

            txt = sel.Go(txt, "Maak een keuze", False)
            If txt = "" Then Exit Sub
            TX = txt.Split("=")
            txt = TX(1)
        End If

        ' InputBox returns "" both on Cancel and on an emptied field, so either one aborts.
        txt = InputBox("pas de waarden aan", "mumerieke categorie", txt)
        If txt = "" Then Exit Sub



        GENNUMCAT(txt, NUMCATS)
    End Sub

    Private Sub butLEEFTIJD_Click(sender As Object, e As EventArgs) Handles butLEEFTIJD.Click
        Dim NUMCATS As SortedList = FENVONEX.G.U.NUMCATS
        ' A fixed age range spec, passed through the same path as a typed one.
        GENNUMCAT("0TOT11;11TOT20;20TOT30;30TOT65;65TOT110", NUMCATS)
    End Sub
End Class

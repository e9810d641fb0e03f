Imports Microsoft.WindowsMobile.DirectX
Imports Microsoft.WindowsMobile.DirectX.Direct3D

''' <summary>
''' The Score file beside the executable holds one line per entry, score|level|date, stored highest
''' score first.
''' </summary>
Module MRSCores

    ' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Load Score file
    ''' **************************************************************
    '''               Load Score
    ''' </summary>
    ' ----------------------------------------------------------------------------
    Function Load_Score(ByRef lx As ListView) As Boolean


        Dim PATH As String
        PATH = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        PATH &= "\Score"

        ' A missing file leaves the list untouched and returns False.
        If Not IO.File.Exists(PATH) Then       ' If no exist Score file return...
            Return False
        End If

        ' Load File
        Dim F As New System.IO.StreamReader(PATH)
        ' Rows are cleared only once the file exists, so the file replaces what was shown.
        lx.Items.Clear()

        Dim txl As String

        While Not F.EndOfStream

            txl = F.ReadLine
            Dim delimitado() As String
            ' Each line needs at least three fields, score|level|date; fewer makes the indexing
            ' below throw.
            delimitado = txl.Split("|"c)       ' decode string with delimited

            Dim itx As New ListViewItem(delimitado(0))
            itx.SubItems.Add(delimitado(1))
            itx.SubItems.Add(delimitado(2))
            lx.Items.Add(itx)

        End While

        ' Sorted after loading so the table shows highest first whatever the file order.
        Sort_Values(lx)
        F.Close()
        Return True

    End Function

    ''' <summary>
    ''' Save Actual Tab Score into file
    ''' </summary>
    ''' <param name="lx">ListView1 ( Score-TAB)</param>
    Sub Save_Score(ByRef lx As ListView)

        Dim lxt As String
        Dim PATH As String

        ' Sorting first keeps the file in descending order.
        Sort_Values(lx)
        ' before save, order Columns by Value

        PATH = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        PATH &= "\Score"

        If IO.File.Exists(PATH) Then

            ' The old file is deleted so the writer starts from an empty file.
            System.IO.File.Delete(PATH)
        End If

        Dim ls As New System.IO.StreamWriter(PATH)

        For i = 0 To lx.Items.Count - 1

            ' Fields are joined with "|", the separator Load_Score splits on; a "|" inside a field
            ' would shift columns on reload.
            lxt = lx.Items(i).SubItems(0).Text & "|" & lx.Items(i).SubItems(1).Text & "|" & lx.Items(i).SubItems(2).Text
            ls.WriteLine(lxt)
        Next i

        ls.Close()

    End Sub

    ' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Check Record ranking
    ''' </summary>
    ''' <remarks>Check Record/Add Record </remarks>
    Sub ADDCheckScore(ByVal score1 As Integer, ByVal level1 As Integer, ByVal lx As ListView)

        Dim lxx As ListViewItem
        Dim ok As Boolean = False

        ' A new score qualifies if it beats any existing entry.
        For Each lxx In lx.Items

            ' Column 0 must parse as an integer, or CInt throws.
            If CInt(lxx.Text) < score1 Then ok = True
        Next

        ' Fewer than ten entries means any score is accepted. The entry is appended, then the
        ' table is sorted and cut to the ten highest.
        If lx.Items.Count < 10 Then

            ok = True             ' if number items <10 Add item
        End If

        If ok = True Then
            ' Add Record
            lxx = New ListViewItem(CStr(score1))
            lxx.SubItems.Add(CStr(level1))
            lxx.SubItems.Add(System.DateTime.Now.ToShortDateString)
            lx.Items.Add(lxx)
            Sort_Values(lx)
            While lx.Items.Count > 10
                lx.Items.RemoveAt(10)
            End While
        End If

    End Sub

    ''' <summary>
    ''' Sort the ListView/Tab Score
    ''' </summary>
    ''' <param name="lx">ListView1</param>
    Sub Sort_Values(ByVal lx As ListView)

        Dim i As Integer
        Dim x As Integer
        Dim lxt As ListViewItem

        ' Exchange sort, descending by score: after pass i, row i holds the largest remaining
        ' score. Rows are swapped by copying their three column texts. Example: 100, 300, 200
        ' becomes 300, 200, 100.
        For i = 0 To lx.Items.Count - 1       ' Int because Text is a String vs number...

            For x = i + 1 To lx.Items.Count - 1

                If i <> x Then

                    ' Int converts the text to a number, so scores compare numerically and "900"
                    ' ranks below "1000".
                    If Int(CObj(lx.Items.Item(i).SubItems.Item(0).Text)) < Int(CObj(lx.Items.Item(x).SubItems.Item(0).Text)) Then

                        ' The clone keeps row x's original texts while they are overwritten.
                        lxt = CType(lx.Items.Item(x).Clone, ListViewItem)
                        lx.Items.Item(x).SubItems.Item(0).Text = lx.Items.Item(i).SubItems.Item(0).Text
                        lx.Items.Item(x).SubItems.Item(1).Text = lx.Items.Item(i).SubItems.Item(1).Text
                        lx.Items.Item(x).SubItems.Item(2).Text = lx.Items.Item(i).SubItems.Item(2).Text

                        lx.Items.Item(i).SubItems.Item(0).Text = lxt.SubItems.Item(0).Text
                        lx.Items.Item(i).SubItems.Item(1).Text = lxt.SubItems.Item(1).Text
                        lx.Items.Item(i).SubItems.Item(2).Text = lxt.SubItems.Item(2).Text

                    End If
                End If
            Next
        Next

    End Sub
End Module

''' <summary>
''' Fills two list views from the PC records held by the owning Form1: for each of the MAX_PC_DATA
''' slots, ListView1 gets a detailed row and ListView2 a row holding only its 1-based number. The
''' caller must set form before this form loads, since every value is read through it. Each text
''' field is shown with its tab separators replaced by " / ", and each such read is wrapped so that
''' one failing field does not stop the rest of the row.
''' </summary>
Public Class FormD
    Public form As Form1
    Private Sub FormD_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Clear drops the columns as well as the items, so the headers below can be added on every
        ' load without doubling them.
        Me.ListView1.Clear()
        ' Width 0 hides the number column, but the row number is still each item's main text, so
        ' the subitems added below must follow this column order.
        Me.ListView1.Columns.Add("No.", 0)
        Me.ListView1.Columns.Add("許可", 30)
        Me.ListView1.Columns.Add("Date", 120)
        Me.ListView1.Columns.Add("PC Name", 60)
        Me.ListView1.Columns.Add("SID", 60)
        Me.ListView1.Columns.Add("AntiVirus", 60)
        Me.ListView1.Columns.Add("Flags", 60)
        Me.ListView1.Columns.Add("OS", 90)
        Me.ListView1.Columns.Add("BIOS", 90)
        Me.ListView1.Columns.Add("HDD-1", 90)
        Me.ListView1.Columns.Add("HDD-2", 30)
        Me.ListView1.Columns.Add("HDD-3", 30)
        Me.ListView1.Columns.Add("HDD-4", 30)
        Me.ListView1.Columns.Add("MAC-1", 60)
        Me.ListView1.Columns.Add("MAC-2", 30)
        Me.ListView1.Columns.Add("MAC-3", 30)
        Me.ListView1.Columns.Add("MAC-4", 30)

        Dim i As Integer
        ' Every slot gets a row, whether or not it holds data, so an unused slot still yields a
        ' numbered row with whatever values it holds.
        For i = 0 To MAX_PC_DATA - 1
            Dim lvItem1 As New ListViewItem(CStr(i + 1))
            ' Both items carry the same 1-based number, so row i of ListView1 and row i of
            ' ListView2 match; for i = 0 the text is "1".
            Dim lvItem2 As New ListViewItem(CStr(i + 1))
            With Me.form
                ' This read is outside any Try: if form is unset or the record array is shorter
                ' than MAX_PC_DATA, it throws here and ends the load.
                If .m_dtPCInfo(i).bAllow Then
                    ' A circle marks a PC whose record is allowed; otherwise the cell is left
                    ' blank.
                    lvItem2.SubItems.Add("○")
                Else
                    lvItem2.SubItems.Add("")
                End If

                lvItem2.SubItems.Add(.m_dtPCInfo(i).sDate)
                lvItem2.SubItems.Add(.m_dtPCInfo(i).sPCName)
                lvItem2.SubItems.Add(.m_dtPCInfo(i).sSID)
                ' If reading the field throws, the exception is swallowed and no subitem is added,
                ' so every later value in the row lands one column to the left.
                Try
                    Dim s As String
                    s = .m_dtPCInfo(i).sAntiVirus
                    ' VB treats Nothing as equal to "", so a missing value skips Replace and is
                    ' added as an empty cell; otherwise each tab becomes a separator, e.g. "a" &
                    ' vbTab & "b" shows as "a / b".
                    If s <> "" Then
                        s = s.Replace("" & vbTab & "", " / ")
                    End If
                    lvItem2.SubItems.Add(s)
                Catch ex As Exception
                End Try
                ' Flags are added as stored, with no tab replacement and no Try around them.
                lvItem2.SubItems.Add(.m_dtPCInfo(i).sRestrict)

                Try
                    Dim s As String
                    s = .m_dtPCInfo(i).sOS
                    If s <> "" Then
                        s = s.Replace("" & vbTab & "", " / ")
                    End If
                    lvItem2.SubItems.Add(s)
                Catch ex As Exception
                End Try
                Try
                    Dim s As String
                    s = .m_dtPCInfo(i).sBIOS
                    If s <> "" Then
                        s = s.Replace("" & vbTab & "", " / ")
                    End If
                    lvItem2.SubItems.Add(s)
                Catch ex As Exception
                End Try

                Try
                    Dim s As String
                    ' Indexes 0 to 3 of sHDD and sMAC fill columns HDD-1 to HDD-4 and MAC-1 to
                    ' MAC-4; a Nothing or shorter array throws here and is caught as above.
                    s = .m_dtPCInfo(i).sHDD(0)
                    If s <> "" Then
                        s = s.Replace("" & vbTab & "", " / ")
                    End If
                    lvItem2.SubItems.Add(s)
                Catch ex As Exception
                End Try
                Try
                    Dim s As String
                    s = .m_dtPCInfo(i).sHDD(1)
                    If s <> "" Then
                        s = s.Replace("" & vbTab & "", " / ")
                    End If
                    lvItem2.SubItems.Add(s)
                Catch ex As Exception
                End Try
                Try
                    Dim s As String
                    s = .m_dtPCInfo(i).sHDD(2)
                    If s <> "" Then
                        s = s.Replace("" & vbTab & "", " / ")
                    End If
                    lvItem2.SubItems.Add(s)
                Catch ex As Exception
                End Try
                Try
                    Dim s As String
                    s = .m_dtPCInfo(i).sHDD(3)
                    If s <> "" Then
                        s = s.Replace("" & vbTab & "", " / ")
                    End If
                    lvItem2.SubItems.Add(s)
                Catch ex As Exception
                End Try

                Try
                    Dim s As String
                    s = .m_dtPCInfo(i).sMAC(0)
                    If s <> "" Then
                        s = s.Replace("" & vbTab & "", " / ")
                    End If
                    lvItem2.SubItems.Add(s)
                Catch ex As Exception
                End Try
                Try
                    Dim s As String
                    s = .m_dtPCInfo(i).sMAC(1)
                    If s <> "" Then
                        s = s.Replace("" & vbTab & "", " / ")
                    End If
                    lvItem2.SubItems.Add(s)
                Catch ex As Exception
                End Try
                Try
                    Dim s As String
                    s = .m_dtPCInfo(i).sMAC(2)
                    If s <> "" Then
                        s = s.Replace("" & vbTab & "", " / ")
                    End If
                    lvItem2.SubItems.Add(s)
                Catch ex As Exception
                End Try
                Try
                    Dim s As String
                    s = .m_dtPCInfo(i).sMAC(3)
                    If s <> "" Then
                        s = s.Replace("" & vbTab & "", " / ")
                    End If
                    lvItem2.SubItems.Add(s)
                Catch ex As Exception
                End Try
                Try
                    Dim s As String
                    s = .m_dtPCInfo(i).sMAC(2)
                    If s <> "" Then
                        s = s.Replace("" & vbTab & "", " / ")
                    End If
                    lvItem2.SubItems.Add(s)
                Catch ex As Exception
                End Try
            End With

            ' The detailed row and the number-only row are appended in the same pass, which keeps
            ' both views in the same order.
            Me.ListView1.Items.Add(lvItem2)
    
            Me.ListView2.Items.Add(lvItem1)

        Next

    End Sub
End Class

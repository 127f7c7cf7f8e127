Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Windows
Imports System.Windows.Controls

Namespace lineage2_sl
Partial Public NotInheritable Class MainPage
    Inherits UserControl

    ''' <summary>
    ''' Packs the twelve option check boxes into a number using bits 0 to 11 for whichever of the
    ''' six tabs is selected, then rewrites the whole settings file in per-user isolated storage and
    ''' closes the options grid. Only the selected tab's value is recomputed; the other five are
    ''' written as they already stand in ClientState, so the file always carries all six. The file
    ''' is fully replaced each time: the six values, then the optional server list with its count,
    ''' then the auto-start flag, one item per line. The grid is closed only after the storage block
    ''' completes without throwing.
    ''' </summary>
    Private Sub SaveSettings(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles FirstActionButton.Click
        ' Tab indexes 0 to 5 pick BinaryValue01 to BinaryValue06; any other index matches no case,
        ' so no value changes but the file is still rewritten below.
        Select Case MainTabs.SelectedIndex
            Case 0
                ' The first term assigns rather than adds, which clears the tab's old bits. A
                ' checked box converts to -1, so the shift sets every bit from the target upward
                ' and the mask keeps just that one: -1 << 9 is -512, and -512 And 512 gives 512,
                ' while an unchecked box gives 0.
                ClientState.BinaryValue01 = (CtlCheckBox2.IsChecked << 9) And 512L
                ' Each box owns a distinct bit, so adding works the same as OR-ing and no carry
                ' can occur; bits 9 down to 3 go to CtlCheckBox2 through CtlCheckBox8.
                ClientState.BinaryValue01 += (CtlCheckBox3.IsChecked << 8) And 256L
                ClientState.BinaryValue01 += (CtlCheckBox4.IsChecked << 7) And 128L
                ClientState.BinaryValue01 += (CtlCheckBox5.IsChecked << 6) And 64L
                ClientState.BinaryValue01 += (CtlCheckBox6.IsChecked << 5) And 32L
                ClientState.BinaryValue01 += (CtlCheckBox7.IsChecked << 4) And 16L
                ClientState.BinaryValue01 += (CtlCheckBox8.IsChecked << 3) And 8L
                ' Bits 2, 1 and 0 hold the first, second and third option boxes, in that reversed
                ' order.
                ClientState.BinaryValue01 += (FirstOptionCheckBox.IsChecked << 2) And 4L
                ClientState.BinaryValue01 += (SecondOptionCheckBox.IsChecked << 1) And 2
                ' Bit 0 needs no shift, since -1 And 1 is 1.
                ClientState.BinaryValue01 += ThirdOptionCheckBox.IsChecked And 1
                ' The fourth and fifth boxes take bits 10 and 11, above the CtlCheckBox range, so
                ' the value stays within 0 to 4095. For example, with only CtlCheckBox2 and
                ' FifthOptionCheckBox checked, the result is 512 + 2048 = 2560.
                ClientState.BinaryValue01 += (FourthOptionCheckBox.IsChecked << 10) And 1024L
                ClientState.BinaryValue01 += (FifthOptionCheckBox.IsChecked << 11) And 2048L
            Case 1
                ' Same bit layout as the first tab, stored in BinaryValue02; a change to the
                ' layout has to be repeated in all six cases to keep the stored values comparable.
                ClientState.BinaryValue02 = (CtlCheckBox2.IsChecked << 9) And 512L
                ClientState.BinaryValue02 += (CtlCheckBox3.IsChecked << 8) And 256L
                ClientState.BinaryValue02 += (CtlCheckBox4.IsChecked << 7) And 128L
                ClientState.BinaryValue02 += (CtlCheckBox5.IsChecked << 6) And 64L
                ClientState.BinaryValue02 += (CtlCheckBox6.IsChecked << 5) And 32L
                ClientState.BinaryValue02 += (CtlCheckBox7.IsChecked << 4) And 16L
                ClientState.BinaryValue02 += (CtlCheckBox8.IsChecked << 3) And 8L
                ClientState.BinaryValue02 += (FirstOptionCheckBox.IsChecked << 2) And 4L
                ClientState.BinaryValue02 += (SecondOptionCheckBox.IsChecked << 1) And 2
                ClientState.BinaryValue02 += ThirdOptionCheckBox.IsChecked And 1
                ClientState.BinaryValue02 += (FourthOptionCheckBox.IsChecked << 10) And 1024L
                ClientState.BinaryValue02 += (FifthOptionCheckBox.IsChecked << 11) And 2048L
            Case 2
                ClientState.BinaryValue03 = (CtlCheckBox2.IsChecked << 9) And 512L
                ClientState.BinaryValue03 += (CtlCheckBox3.IsChecked << 8) And 256L
                ClientState.BinaryValue03 += (CtlCheckBox4.IsChecked << 7) And 128L
                ClientState.BinaryValue03 += (CtlCheckBox5.IsChecked << 6) And 64L
                ClientState.BinaryValue03 += (CtlCheckBox6.IsChecked << 5) And 32L
                ClientState.BinaryValue03 += (CtlCheckBox7.IsChecked << 4) And 16L
                ClientState.BinaryValue03 += (CtlCheckBox8.IsChecked << 3) And 8L
                ClientState.BinaryValue03 += (FirstOptionCheckBox.IsChecked << 2) And 4L
                ClientState.BinaryValue03 += (SecondOptionCheckBox.IsChecked << 1) And 2
                ClientState.BinaryValue03 += ThirdOptionCheckBox.IsChecked And 1
                ClientState.BinaryValue03 += (FourthOptionCheckBox.IsChecked << 10) And 1024L
                ClientState.BinaryValue03 += (FifthOptionCheckBox.IsChecked << 11) And 2048L
            Case 3
                ClientState.BinaryValue04 = (CtlCheckBox2.IsChecked << 9) And 512L
                ClientState.BinaryValue04 += (CtlCheckBox3.IsChecked << 8) And 256L
                ClientState.BinaryValue04 += (CtlCheckBox4.IsChecked << 7) And 128L
                ClientState.BinaryValue04 += (CtlCheckBox5.IsChecked << 6) And 64L
                ClientState.BinaryValue04 += (CtlCheckBox6.IsChecked << 5) And 32L
                ClientState.BinaryValue04 += (CtlCheckBox7.IsChecked << 4) And 16L
                ClientState.BinaryValue04 += (CtlCheckBox8.IsChecked << 3) And 8L
                ClientState.BinaryValue04 += (FirstOptionCheckBox.IsChecked << 2) And 4L
                ClientState.BinaryValue04 += (SecondOptionCheckBox.IsChecked << 1) And 2
                ClientState.BinaryValue04 += ThirdOptionCheckBox.IsChecked And 1
                ClientState.BinaryValue04 += (FourthOptionCheckBox.IsChecked << 10) And 1024L
                ClientState.BinaryValue04 += (FifthOptionCheckBox.IsChecked << 11) And 2048L
            Case 4
                ClientState.BinaryValue05 = (CtlCheckBox2.IsChecked << 9) And 512L
                ClientState.BinaryValue05 += (CtlCheckBox3.IsChecked << 8) And 256L
                ClientState.BinaryValue05 += (CtlCheckBox4.IsChecked << 7) And 128L
                ClientState.BinaryValue05 += (CtlCheckBox5.IsChecked << 6) And 64L
                ClientState.BinaryValue05 += (CtlCheckBox6.IsChecked << 5) And 32L
                ClientState.BinaryValue05 += (CtlCheckBox7.IsChecked << 4) And 16L
                ClientState.BinaryValue05 += (CtlCheckBox8.IsChecked << 3) And 8L
                ClientState.BinaryValue05 += (FirstOptionCheckBox.IsChecked << 2) And 4L
                ClientState.BinaryValue05 += (SecondOptionCheckBox.IsChecked << 1) And 2
                ClientState.BinaryValue05 += ThirdOptionCheckBox.IsChecked And 1
                ClientState.BinaryValue05 += (FourthOptionCheckBox.IsChecked << 10) And 1024L
                ClientState.BinaryValue05 += (FifthOptionCheckBox.IsChecked << 11) And 2048L
            Case 5
                ' Last tab; its value is the sixth number line in the file.
                ClientState.BinaryValue06 = (CtlCheckBox2.IsChecked << 9) And 512L
                ClientState.BinaryValue06 += (CtlCheckBox3.IsChecked << 8) And 256L
                ClientState.BinaryValue06 += (CtlCheckBox4.IsChecked << 7) And 128L
                ClientState.BinaryValue06 += (CtlCheckBox5.IsChecked << 6) And 64L
                ClientState.BinaryValue06 += (CtlCheckBox6.IsChecked << 5) And 32L
                ClientState.BinaryValue06 += (CtlCheckBox7.IsChecked << 4) And 16L
                ClientState.BinaryValue06 += (CtlCheckBox8.IsChecked << 3) And 8L
                ClientState.BinaryValue06 += (FirstOptionCheckBox.IsChecked << 2) And 4L
                ClientState.BinaryValue06 += (SecondOptionCheckBox.IsChecked << 1) And 2
                ClientState.BinaryValue06 += ThirdOptionCheckBox.IsChecked And 1
                ClientState.BinaryValue06 += (FourthOptionCheckBox.IsChecked << 10) And 1024L
                ClientState.BinaryValue06 += (FifthOptionCheckBox.IsChecked << 11) And 2048L
        End Select
        ' The store handle is disposed last, after the writer and the stream, so the text is
        ' flushed and the file closed before the store is released.
        Using h = IsolatedStorageFile.GetUserStoreForApplication
            ' Ensures the folder exists before the file path inside it is used.
            If Not h.DirectoryExists(StringDecoder.Decode("\PQYVX")) Then
                h.CreateDirectory(StringDecoder.Decode("\PQYVX"))
            End If
            ' Any earlier file is removed, so the new contents never mix with old lines.
            If h.FileExists(StringDecoder.Decode("\PQYVX" & ChrW(16) & "R^VQ" & ChrW(17) & "[^K")) Then
                h.DeleteFile(StringDecoder.Decode("\PQYVX" & ChrW(16) & "R^VQ" & ChrW(17) & "[^K"))
            End If
            ' FileMode.Create opens a new empty file at the same path inside the folder checked
            ' above.
            Using i As IsolatedStorageFileStream = New IsolatedStorageFileStream(StringDecoder.Decode("\PQYVX" & ChrW(16) & "R^VQ" & ChrW(17) & "[^K"), FileMode.Create, h)
                Using j As StreamWriter = New StreamWriter(i)
                    ' Six lines of decimal text come first, in tab order, whether or not each tab
                    ' was changed this time.
                    j.WriteLine(ClientState.BinaryValue01.ToString)
                    j.WriteLine(ClientState.BinaryValue02.ToString)
                    j.WriteLine(ClientState.BinaryValue03.ToString)
                    j.WriteLine(ClientState.BinaryValue04.ToString)
                    j.WriteLine(ClientState.BinaryValue05.ToString)
                    j.WriteLine(ClientState.BinaryValue06.ToString)
                    ' When there is no server list, neither the count nor any names are written,
                    ' so the seventh line is then the auto-start value rather than a count.
                    If ClientState.ServerNames IsNot Nothing Then
                        ' The count line comes before the names so the list length is known ahead
                        ' of them; a zero-length array writes just 0 and no names.
                        j.WriteLine(ClientState.ServerNames.Length)
                        For iM As Integer = 0 To ClientState.ServerNames.Length - 1
                            j.WriteLine(ClientState.ServerNames(iM))
                        Next
                    End If
                    ' Always the last line, written whether or not the server list was present.
                    j.WriteLine(ScriptRunner.AutoStart)
                End Using
            End Using
        End Using
        ' Runs only after the file is written and all handles are closed; an exception in the
        ' storage block skips it and leaves the grid open.
        VisibilityHelper.Close(CtlGrid5)
    End Sub
End Class
End Namespace

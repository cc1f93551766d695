' Keeps application-wide undo and redo history as byte snapshots of selected parts of the editing
' state. addNew records the parts named by its mode codes and empties the redo side. undo and redo
' first snapshot the current state under the same mode codes onto the opposite stack, then pop
' their own top entry and rebuild the state from it through pop_and_Draw. 状態保存toByte writes, and
' pop_and_Draw reads, one shared record layout: a mode byte, then a header read up to a zero byte
' whose first comma field is usually an item count, then fixed-size item bytes. Registered texture
' images use a separate layout whose lead bytes are 32 or more, and pop_and_Draw reads that
' section to the end of the buffer.
Imports System.Xml.Serialization
Imports System.Windows
Imports System.Drawing
''' <summary>
''' All members are Shared, so there is one history per process; the lists and the position counters
''' are public and must be changed together, because the pops assume each position equals its
''' stack's Count.
''' </summary>
Public Class undoRedoClass
    ''' <summary>
    ''' addNewのモード(2:線 4:多角形 5:表裏反転)
    ''' </summary>
    Public Enum UndoType
        頂点移動 = 2
        三次元移動 = 4
        座標を範囲選択内移動直線コピー切断 = 5
    End Enum
    ''' <summary>
    ''' addNewのモード(0:点 2:線 4:多角形)
    ''' </summary>
    Public Enum Ope
        線追加 = 2
        ハンドル移動 = 0
        線削除 = 2
        線編集 = 4
    End Enum
    ''' <summary>
    ''' Upper bound for each stack; once a position reaches it, every further push drops the oldest
    ''' entry, so the position stays at 100.
    ''' </summary>
    Public Shared Property MaxCapacity As Integer = 100
    ''' <summary>
    ''' Each entry is one snapshot from 状態保存toByte; index i pairs with undostackMode(i), which holds
    ''' the mode codes used to build it.
    ''' </summary>
    Public Shared Property undostack As New List(Of List(Of Byte))
    Public Shared Property undostackMode As New List(Of Integer())
    ''' <summary>
    ''' Mirrors undostack; it is filled only by undo and emptied by addNew and clearBuffer.
    ''' </summary>
    Public Shared Property redostack As New List(Of List(Of Byte))
    Public Shared Property redostackMode As New List(Of Integer())
    ''' <summary>
    ''' Count of valid entries; the push and pop code keeps it equal to undostack.Count and uses it
    ''' as the index one past the top.
    ''' </summary>
    Private Shared Property _undostackPosition As Integer = 0
    Private Shared Property _redostackPosition As Integer = 0
    Shared Property undostackPosition As Integer
        Get
            Return _undostackPosition
        End Get
        Set(value As Integer)
            _undostackPosition = value
        End Set
    End Property
    Shared Property redostackPosition As Integer
        Get
            Return _redostackPosition
        End Get
        Set(value As Integer)
            _redostackPosition = value
        End Set
    End Property
    ''' <summary>
    ''' Empties both histories and both counters and marks the data as unmodified, so nothing
    ''' recorded earlier can be undone afterwards.
    ''' </summary>
    Shared Sub clearBuffer()
        undostack.Clear()
        redostack.Clear()
        undostackMode.Clear()
        redostackMode.Clear()
        undostackPosition = 0
        redostackPosition = 0
        アプリ保存情報.Isデーター改変 = False
    End Sub
    ''' <summary>
    ''' Steps back one change and does nothing when the undo stack is empty. The current state is
    ''' snapshotted with the same mode codes as the top undo entry before that entry is restored, so
    ''' redo can bring back exactly the parts that undo overwrites.
    ''' </summary>
    Shared Sub undo()
        If undostackPosition < 1 Then Exit Sub
        ' Clears the coordinate input text before the state it may refer to is replaced.
        MainW_座標値編集.Text = ""
        Dim savemode = undostackMode(undostackPosition - 1)
        Dim savedata As List(Of Byte) = 状態保存toByte(savemode)
        ' Full redo stack: every entry shifts down one, overwriting index 0, the now duplicated
        ' last slot is removed and the new snapshot appended, so the position stays at
        ' MaxCapacity. With 100 entries, old entry 1 becomes entry 0 and the new snapshot becomes
        ' entry 99.
        If redostackPosition = MaxCapacity Then
            For i = 0 To redostackPosition - 2
                redostack(i) = redostack(i + 1)
                redostackMode(i) = redostackMode(i + 1)
            Next
            redostack.RemoveAt(redostack.Count - 1)
            redostackMode.RemoveAt(redostackMode.Count - 1)
            redostack.Add(savedata)
            redostackMode.Add(savemode)
        Else
            redostack.Add(savedata)
            redostackMode.Add(savemode)
            redostackPosition = redostackPosition + 1
        End If
        ' The restore must come after the snapshot above; otherwise the redo entry would capture
        ' the already restored state.
        undostackPop()
        drawobj()
    End Sub
    ''' <summary>
    ''' Same history step as undo, but the coordinate text and the drawing are left untouched, so
    ''' the caller has to redraw.
    ''' </summary>
    Shared Sub undo画面更新無し()
        If undostackPosition < 1 Then Exit Sub
        Dim savemode = undostackMode(undostackPosition - 1)
        Dim savedata As List(Of Byte) = 状態保存toByte(savemode)
        If redostackPosition = MaxCapacity Then
            For i = 0 To redostackPosition - 2
                redostack(i) = redostack(i + 1)
                redostackMode(i) = redostackMode(i + 1)
            Next
            redostack.RemoveAt(redostack.Count - 1)
            redostackMode.RemoveAt(redostackMode.Count - 1)
            redostack.Add(savedata)
            redostackMode.Add(savemode)
        Else
            redostack.Add(savedata)
            redostackMode.Add(savemode)
            redostackPosition = redostackPosition + 1
        End If
        undostackPop()

    End Sub

    ''' <summary>
    ''' Inverse of undo: snapshots the current state under the top redo entry's mode codes onto the
    ''' undo stack, with the same capacity shift, and then restores that redo entry and redraws.
    ''' </summary>
    Shared Sub redo()
        If redostackPosition < 1 Then Exit Sub
        MainW_座標値編集.Text = ""
        Dim savemode = redostackMode(redostackPosition - 1)
        Dim savedata As List(Of Byte) = 状態保存toByte(savemode)
        If undostackPosition = MaxCapacity Then
            For i = 0 To undostackPosition - 2
                undostack(i) = undostack(i + 1)
                undostackMode(i) = undostackMode(i + 1)
            Next
            undostack.RemoveAt(undostack.Count - 1)
            undostackMode.RemoveAt(undostackMode.Count - 1)
            undostack.Add(savedata)
            undostackMode.Add(savemode)
        Else
            undostack.Add(savedata)
            undostackMode.Add(savemode)
            undostackPosition = undostackPosition + 1
        End If
        redostackPop()
        drawobj()
    End Sub
    ''' <summary>
    ''' Records the state of the parts named in mode. The snapshot is what undo restores, so it must
    ''' be taken before those parts are changed. Any redo history is discarded, because a new change
    ''' branches away from it. Also marks the data as modified and resets 座標編集中HPID to -1.
    ''' </summary>
    Shared Sub addNew(ParamArray mode As Integer())
        Dim savedata As New List(Of Byte)
        アプリ保存情報.Isデーター改変 = True
        Dim i As Integer
        ' Only a .psk2 file being edited gets the overwrite-save button enabled here; other
        ' extensions leave it as it is.
        Dim extention As String = (IO.Path.GetExtension(MainWindow.編集中ファイル名)).ToLower
        If extention = ".psk2" Then
            MainWindow.BT上書きセーブChgEnable(True)
        End If
        座標編集中HPID = -1
        savedata = 状態保存toByte(mode)
        ' Full stack: entries shift down so the oldest is lost and the position is not raised;
        ' otherwise the position grows by one. In both cases the new snapshot is appended last.
        If undostackPosition = MaxCapacity Then
            For i = 0 To undostackPosition - 2
                undostack(i) = undostack(i + 1)
                undostackMode(i) = undostackMode(i + 1)
            Next
            undostack.RemoveAt(undostack.Count - 1)
            undostackMode.RemoveAt(undostackMode.Count - 1)
        Else
            undostackPosition = undostackPosition + 1
        End If
        undostack.Add(savedata)
        undostackMode.Add(mode)
        ' A new change makes anything undone earlier unreachable.
        redostack.Clear()
        redostackMode.Clear()
        redostackPosition = 0
    End Sub
    ''' <summary>
    ''' Serializes the parts named in mode, in the order given, into one buffer of records.
    ''' Duplicate codes produce duplicate records, and unknown codes add nothing. Order matters on
    ''' read: a mode 0 record must come before modes 2 and 4, or their handle indices are not
    ''' remapped in pop_and_Draw.
    ''' </summary>
    Shared Function 状態保存toByte(mode As Integer()) As List(Of Byte)
        Dim result As New List(Of Byte)
        For i = 0 To mode.Length - 1

            Select Case mode(i)
                Case 10
                    result.Add(10)
                    ' Mode 10 has no item bytes; the whole settings string is the header and is
                    ' handed back to 文字列解析v2 as its comma-split fields.
                    result.AddRange(strTobytes(アプリ保存情報.セーブ用文字列化v2))
                Case 0
                    result.Add(0)
                    ' The reader takes each handle point as 16 bytes.
                    result.AddRange(strTobytes(ハンドルポイント.Count.ToString))

                    For Each p In ハンドルポイント
                        result.AddRange(p.toarray)
                    Next
                Case 1
                    result.Add(1)
                    ' The header is a placeholder the reader never parses; the reader expects 4
                    ' bytes per v_position_g element followed by one texture-number byte.
                    result.AddRange(strTobytes("@"))
                    result.AddRange(背景画像TB.toarray)
                    result.Add(背景テクスチャー番号)


                Case 2
                    result.Add(2)
                    ' The reader takes each line as 17 bytes.
                    result.AddRange(strTobytes(線2D_arr.Count.ToString))
                    For Each p In 線2D_arr
                        result.AddRange(p.toarray)
                    Next

                Case 3
                    result.Add(3)
                    ' The reader takes each circular handle point as 12 bytes.
                    result.AddRange(strTobytes(円形ハンドルポイント管理.円形ハンドルポイント情報List.Count.ToString))
                    For Each p In 円形ハンドルポイント管理.円形ハンドルポイント情報List
                        result.AddRange(p.toarray)
                    Next
                Case 4
                    result.Add(4)
                    ' One count covers all four lists. On read, each item is 80 bytes, and its
                    ' first byte (1 for 多角形表現Class) and its uv角度 decide which list it returns to.
                    Dim count As Integer = 組み合わせテストClass.多角形表現list.Count + 組み合わせテストClass.Lips形表現list.Count + 組み合わせテストClass.多角形表現list_被除外.Count + 組み合わせテストClass.Lips形表現list_被除外.Count
                    result.AddRange(strTobytes(count.ToString))
                    For Each hp In 組み合わせテストClass.多角形表現list
                        result.AddRange(hp.toarray(hp))
                    Next
                    For Each hp In 組み合わせテストClass.Lips形表現list
                        result.AddRange(hp.toarray(hp))
                    Next
                    ' Excluded items are marked by adding 10000 to uv角度 on a clone, so the live
                    ' object is unchanged. uv角度 30 is written as 10030; the reader sees a value
                    ' above 5000, subtracts 10000 and puts the item back in the excluded list.
                    ' Angles of items that are not excluded must therefore stay at or below 5000.
                    For Each hp In 組み合わせテストClass.多角形表現list_被除外
                        Dim hp1 As 多角形表現Class = hp.MakeClone
                        hp1.uv角度 = 10000 + hp1.uv角度
                        result.AddRange(hp1.toarray(hp1))
                    Next
                    For Each hp In 組み合わせテストClass.Lips形表現list_被除外
                        Dim hp1 As Lips型表現Class = hp.MakeClone
                        hp1.uv角度 = 10000 + hp1.uv角度
                        result.AddRange(hp1.toarray(hp1))
                    Next

                Case 5
                    result.Add(5)
                    ' Each string is read back up to a zero byte, so a string must not contain
                    ' one.
                    result.AddRange(strTobytes(多角形表裏反転Class.要素第一次.Count.ToString))
                    For Each str As String In 多角形表裏反転Class.要素第一次
                        result.AddRange(strTobytes(str))
                    Next

                Case 6
                    result.Add(6)
                    ' The header "1" is parsed on read but not used; exactly 80 bytes of face
                    ' projection data are expected after it.
                    result.AddRange(strTobytes("1"))
                    result.AddRange(顔投影TB.toarray)

            End Select
        Next
        Return result
    End Function

    ''' <summary>
    ''' Restores the top undo entry and removes it. Index position-1 is read before
    ''' RemoveAt(Count-1), and these are the same element only while the position equals the list
    ''' count.
    ''' </summary>
    Shared Sub undostackPop()
        If undostackPosition = 0 Then Exit Sub
        undostackPosition = undostackPosition - 1
        Dim savedata As List(Of Byte) = undostack(undostackPosition)
        undostack.RemoveAt(undostack.Count - 1)
        undostackMode.RemoveAt(undostackMode.Count - 1)
        pop_and_Draw(savedata)
    End Sub

    ''' <summary>
    ''' Same as undostackPop for the redo side.
    ''' </summary>
    Shared Sub redostackPop()
        If redostackPosition = 0 Then Exit Sub
        redostackPosition = redostackPosition - 1

        Dim savedata As List(Of Byte) = redostack(redostackPosition)
        redostack.RemoveAt(redostack.Count - 1)
        redostackMode.RemoveAt(redostackMode.Count - 1)
        pop_and_Draw(savedata)
    End Sub

    ''' <summary>
    ''' Rebuilds the editing state from one snapshot, record by record, replacing each list that a
    ''' record covers; parts with no record are left as they are. Items whose handle, line or vertex
    ''' indices fall outside the restored lists are dropped rather than added.
    ''' </summary>
    Shared Sub pop_and_Draw(ByRef savedata As List(Of Byte))
        Dim position As Integer = 0
        Dim num1 As Integer
        Dim vsize As Integer
        Dim mode As Byte
        Dim temparr As Byte()
        Dim savedatalist As New List(Of Byte)

        ' Stays empty unless a mode 0 record is read first. Entry j then holds the ID that
        ' ハンドルポイント_add gave to saved handle j, and later line and polygon indices are translated
        ' through it.
        Dim HPIDArr1 As Integer() = New Integer() {}

        Dim strarr As String()

        Dim mystr As String
        While position <= savedata.Count - 1
            mode = savedata(position)
            position = position + 1
            ' A lead byte of 32 or more starts the texture section, which runs to the end of the
            ' buffer, so nothing after it is read as a record.
            If mode >= 32 Then
                position = position - 1
                テクスチャー画像読み込み処理(savedata, position)
                Exit While
            End If

            savedatalist.Clear()
            ' The header runs to the next zero byte; with no terminator, this loop indexes past
            ' the end and throws.
            While savedata(position) <> 0
                savedatalist.Add(savedata(position))
                position = position + 1
            End While
            strarr = System.Text.Encoding.GetEncoding(932).GetString(savedatalist.ToArray).Split(",")
            strarr(0).Trim()

            ' Skips the header's zero byte so position points at the first item byte.
            position = position + 1
            Select Case mode
                Case 0
                    vsize = 16
                    num1 = Integer.Parse(strarr(0))
                    Dim savedata0 As Byte() = New Byte(vsize - 1) {}
                    Dim p0 As ハンドルポイントclass
                    Dim point1 As New ハンドルポイントclass(New Point3DUser(0!, 0!, 0!), 0)
                    ' With a count of 0 this gives an empty array, so later records in this
                    ' snapshot are not remapped.
                    ReDim HPIDArr1(num1 - 1)
                    ハンドルポイント_clear()
                    For j = 0 To num1 - 1

                        savedata.CopyTo(position + j * vsize, savedata0, 0, savedata0.Count)
                        p0 = point1.fromarray(savedata0)
                        ' The saved point is copied into a new object and registered; the returned
                        ' ID may differ from j.
                        HPIDArr1(j) = ハンドルポイント_add(New ハンドルポイントclass(p0.point_3D, p0.IsLocked))
                    Next
                    position = position + num1 * vsize

                Case 1
                    temparr = New Byte(3) {}
                    ' One 4-byte value per element of v_position_g, so the element count must
                    ' match the count used when saving.
                    For j = 0 To v_position_g.Length - 1
                        savedata.CopyTo(position + j * 4, temparr, 0, 4)
                        v_position_g(j) = 背景画像TB.fromarray(temparr)
                    Next
                    position = position + v_position_g.Length * 4
                    背景テクスチャー番号 = savedata(position)
                    position = position + 1
                    背景画像TB.背景テクスチャー番号表示()

                Case 2
                    vsize = 17
                    num1 = Integer.Parse(strarr(0))
                    Dim line1 As 線2D_class
                    Dim savedata1 As Byte() = New Byte(vsize - 1) {}
                    Dim line2 As New 線2D_class(0, -1, 0, 線2DType1.ベジエ, 線2DType2.通常)
                    線2D_arr.Clear()
                    For j = 0 To num1 - 1
                        savedata.CopyTo(position + j * vsize, savedata1, 0, savedata1.Count)
                        line1 = line2.fromarray(savedata1)

                        ' Only Bezier lines remap their control point; other types keep 制御点Index
                        ' as stored.
                        If HPIDArr1.Length > 0 Then
                            line1.起点Index = HPIDArr1(line1.起点Index)
                            If line1.type1 = 線2DType1.ベジエ Then
                                line1.制御点Index = HPIDArr1(line1.制御点Index)
                            End If
                            line1.終点Index = HPIDArr1(line1.終点Index)
                        End If
                        ' A line is kept only when its start, its end and, for Bezier, its control
                        ' index all fall within the handle list.
                        If line1.起点Index <= ハンドルポイント.Count - 1 AndAlso line1.終点Index <= ハンドルポイント.Count - 1 Then
                            If Not (line1.type1 = 線2DType1.ベジエ AndAlso line1.制御点Index > ハンドルポイント.Count - 1) Then
                                線2D_arr_Add(line1)
                            End If

                        End If


                    Next
                    position = position + num1 * vsize
                    ブロック重心求積()

                Case 3
                    vsize = 12
                    num1 = Integer.Parse(strarr(0))
                    Dim savedata0 As Byte() = New Byte(vsize - 1) {}
                    Dim p0 As 円形ハンドルポイント管理_0
                    Dim point1 As New 円形ハンドルポイント管理_0(New Point3DUser(0!, 0!, 0!))
                    円形ハンドルポイント管理.円形ハンドルポイント情報List.Clear()
                    For j = 0 To num1 - 1
                        savedata.CopyTo(position + j * vsize, savedata0, 0, savedata0.Count)
                        p0 = point1.fromarray(savedata0)
                        円形ハンドルポイント管理.円形ハンドルポイント情報List.Add(p0)
                    Next
                    position = position + num1 * vsize
                Case 4
                    vsize = 80
                    num1 = Integer.Parse(strarr(0))
                    Dim savedata0 As Byte() = New Byte(vsize - 1) {}
                    組み合わせテストClass.多角形表現list.Clear()
                    組み合わせテストClass.多角形表現list_被除外.Clear()
                    組み合わせテストClass.Lips形表現list.Clear()
                    組み合わせテストClass.Lips形表現list_被除外.Clear()
                    Dim p0 As 多角形表現Class
                    Dim p0_a As Lips型表現Class

                    除外多角形hash.Clear()

                    For j = 0 To num1 - 1

                        savedata.CopyTo(position + j * vsize, savedata0, 0, savedata0.Count)

                        ' First byte 1 selects 多角形表現Class; any other value selects Lips型表現Class.
                        If savedata0(0) = 1 Then
                            Dim point1 As New 多角形表現Class(4)
                            p0 = point1.fromarray(savedata0)
                            ' Items with 角数 4 check four vertices and four edges; any other 角数
                            ' checks three. The item is skipped when a vertex lies beyond the
                            ' handle list or an edge beyond the line list.
                            If p0.角数 = 4 Then
                                If HPIDArr1.Length > 0 Then
                                    p0.頂点(0) = HPIDArr1(p0.頂点(0))
                                    p0.頂点(1) = HPIDArr1(p0.頂点(1))
                                    p0.頂点(2) = HPIDArr1(p0.頂点(2))
                                    p0.頂点(3) = HPIDArr1(p0.頂点(3))
                                End If

                                If p0.頂点(0) <= ハンドルポイント.Count - 1 AndAlso
                                    p0.頂点(1) <= ハンドルポイント.Count - 1 AndAlso
                                    p0.頂点(2) <= ハンドルポイント.Count - 1 AndAlso
                                    p0.頂点(3) <= ハンドルポイント.Count - 1 Then
                                    If p0.辺(0) <= 線2D_arr.Count - 1 AndAlso
                                        p0.辺(1) <= 線2D_arr.Count - 1 AndAlso
                                        p0.辺(2) <= 線2D_arr.Count - 1 AndAlso
                                        p0.辺(3) <= 線2D_arr.Count - 1 Then
                                    Else
                                        Continue For
                                    End If
                                Else
                                    Continue For
                                End If

                            Else
                                If HPIDArr1.Length > 0 Then
                                    p0.頂点(0) = HPIDArr1(p0.頂点(0))
                                    p0.頂点(1) = HPIDArr1(p0.頂点(1))
                                    p0.頂点(2) = HPIDArr1(p0.頂点(2))
                                End If

                                If p0.頂点(0) <= ハンドルポイント.Count - 1 AndAlso
                                    p0.頂点(1) <= ハンドルポイント.Count - 1 AndAlso
                                    p0.頂点(2) <= ハンドルポイント.Count - 1 Then
                                    If p0.辺(0) <= 線2D_arr.Count - 1 AndAlso
                                        p0.辺(1) <= 線2D_arr.Count - 1 AndAlso
                                        p0.辺(2) <= 線2D_arr.Count - 1 Then
                                    Else
                                        Continue For
                                    End If
                                Else
                                    Continue For
                                End If
                            End If
                            ' Excluded items are also recorded by 頂点str in 除外多角形hash, which was
                            ' cleared before the loop.
                            If p0.uv角度 > 5000 Then
                                p0.uv角度 = p0.uv角度 - 10000
                                組み合わせテストClass.多角形表現list_被除外.Add(p0)
                                除外多角形hash.Add(p0.頂点str)
                            Else
                                組み合わせテストClass.多角形表現list.Add(p0)
                            End If

                        Else
                            Dim point1a As New Lips型表現Class
                            p0_a = point1a.fromarray(savedata0)
                            If HPIDArr1.Length > 0 Then
                                p0_a.頂点(0) = HPIDArr1(p0_a.頂点(0))
                                p0_a.頂点(1) = HPIDArr1(p0_a.頂点(1))

                            End If

                            ' Lips items are also skipped when both vertices are the same handle.
                            If p0_a.頂点(0) > ハンドルポイント.Count - 1 OrElse
                                    p0_a.頂点(1) > ハンドルポイント.Count - 1 Then
                                Continue For
                            ElseIf p0_a.辺(0) > 線2D_arr.Count - 1 OrElse
                                        p0_a.辺(1) > 線2D_arr.Count - 1 Then
                                Continue For
                            ElseIf p0_a.頂点(0) = p0_a.頂点(1) Then
                                Continue For
                            End If
                            If p0_a.uv角度 > 5000 Then
                                p0_a.uv角度 = p0_a.uv角度 - 10000
                                組み合わせテストClass.Lips形表現list_被除外.Add(p0_a)
                                除外多角形hash.Add(p0_a.頂点str)
                            Else
                                組み合わせテストClass.Lips形表現list.Add(p0_a)
                            End If

                        End If

                    Next

                    組み合わせテストClass.多角形情報統合.Clear()
                    組み合わせテストClass.多角形情報統合.AddRange(組み合わせテストClass.多角形表現list)
                    組み合わせテストClass.多角形情報統合.AddRange(組み合わせテストClass.Lips形表現list)


                    ' Slider change handling is switched off around setSlider and back on
                    ' afterwards. If both lists hold a texture-selected item, the Lips one is
                    ' applied last; Find takes the first match in each list.
                    If Not テクスチャー編集TB Is Nothing Then
                        テクスチャー編集TB.Disable_slider_ValueChanged = True
                        Dim tmp1 As 多角形表現Class = 組み合わせテストClass.多角形表現list.Find(Function(c) c.Isテクスチャー選択中)
                        Dim tmp2 As Lips型表現Class = 組み合わせテストClass.Lips形表現list.Find(Function(c) c.Isテクスチャー選択中)
                        If Not tmp1 Is Nothing Then
                            テクスチャー編集TB.setSlider(tmp1)
                        End If
                        If Not tmp2 Is Nothing Then
                            テクスチャー編集TB.setSlider(tmp2)
                        End If
                        テクスチャー編集TB.Disable_slider_ValueChanged = False
                    End If
                    ' Advances past all items, including those that were skipped.
                    position = position + num1 * vsize
                Case 5
                    num1 = Integer.Parse(strarr(0))
                    多角形表裏反転Class.要素第一次.Clear()

                    ' Strings vary in length and each is read to its own zero byte, so position
                    ' advances inside the loop rather than by count times size.
                    For j = 0 To num1 - 1
                        savedatalist.Clear()
                        While savedata(position) <> 0
                            savedatalist.Add(savedata(position))
                            position = position + 1
                        End While
                        position = position + 1
                        mystr = System.Text.Encoding.GetEncoding(932).GetString(savedatalist.ToArray)
                        mystr.Trim()
                        多角形表裏反転Class.要素第一次.Add(mystr)
                    Next
                Case 6
                    num1 = Integer.Parse(strarr(0))
                    vsize = 80
                    Dim savedata0 As Byte() = New Byte(vsize - 1) {}
                    savedata.CopyTo(position, savedata0, 0, savedata0.Count)
                    顔投影TB.fromarray(savedata0)
                    position = position + vsize

                Case 10
                    アプリ保存情報.文字列解析v2(strarr)



            End Select
        End While

        ' Open management windows are refreshed after every restore, whichever modes were present.
        If Not 多角形解除TB Is Nothing Then 多角形解除TB.多角形解除SetItemSource()
        If Not 多角形反転管理TB Is Nothing Then 多角形反転管理TB.多角形反転管理SetItemSource()


    End Sub

    ''' <summary>
    ''' Builds the texture section from a new list holding the same tuples; entries that cannot be
    ''' encoded are left out.
    ''' </summary>
    Shared Function テクスチャー画像toBinary(ByRef l1 As List(Of Tuple(Of Integer, String, Boolean, Single))) As List(Of Byte)
        Dim li As New List(Of Tuple(Of Integer, String, Boolean, Single))
        For Each p In l1
            li.Add(Tuple.Create(p.Item1, p.Item2, p.Item3, p.Item4))
        Next
        Return テクスチャー画像toBinary0(li)
    End Function

    ''' <summary>
    ''' Reads texture entries from position to the end and replaces 登録テクスチャー_カバー; 登録テクスチャー_カバー非表示要素
    ''' is cleared and not refilled. Each entry is a lead byte, a name, a zero byte, a flag byte, a
    ''' 4-byte Single scale, an 8-byte Double size and that many image bytes.
    ''' </summary>
    Private Shared Sub テクスチャー画像読み込み処理(ByRef savedata0 As List(Of Byte), position As Integer)
        Dim savedata As Byte() = savedata0.ToArray
        Dim テクスチャー番号 As Integer
        Dim size As Double
        Dim 描画フラグ1 As Boolean
        Dim tourokuMagnif As Single
        Dim temparr2 As New List(Of Byte)
        Dim tourokunamae As String

        登録テクスチャー_カバー.Clear()
        登録テクスチャー_カバー非表示要素.Clear()
        ' Stops when fewer than two bytes remain. The lead byte maps back to the texture number,
        ' so 32 gives 1 and 33 gives 2.
        While position < savedata.Length - 1
            テクスチャー番号 = savedata(position) - 32 + 1
            position = position + 1
            temparr2.Clear()
            While savedata(position) <> 0
                temparr2.Add(savedata(position))
                position = position + 1
            End While
            position = position + 1
            tourokunamae = System.Text.Encoding.GetEncoding(932).GetString(temparr2.ToArray)
            描画フラグ1 = savedata(position) <> 0
            position = position + 1
            tourokuMagnif = BitConverter.ToSingle(savedata, position)
            position = position + 4
            size = BitConverter.ToDouble(savedata, position)
            position = position + 8

            ' The size was written as a Double and is converted back to an integer length here.
            Dim temparr As Byte() = New Byte(size - 1) {}
            Buffer.BlockCopy(savedata, position, temparr, 0, size)
            position = position + size

            ' Only the file name of the saved path is kept. The image is written into the temp
            ' texture folder under that name only when no such file exists, and a failed write is
            ' ignored while the entry is still registered.
            tourokunamae = roamingフォルダー名 & temptexフォルダー名 & "\" & IO.Path.GetFileName(tourokunamae)
            Try
                If Not IO.File.Exists(tourokunamae) Then
                    IO.File.WriteAllBytes(tourokunamae, temparr)
                End If

            Catch ex As Exception

            End Try

            登録テクスチャー_カバー.Add(Tuple.Create(テクスチャー番号, tourokunamae, 描画フラグ1, tourokuMagnif))
        End While

    End Sub

    ''' <summary>
    ''' Writes one entry per usable texture in the layout read by テクスチャー画像読み込み処理. Numbers below 1 or
    ''' at or above OpenGL_最大テクスチャー数 are skipped, as are missing, unreadable and zero-width files.
    ''' Any exception is raised before the appends, so no partial entry is written.
    ''' </summary>
    Private Shared Function テクスチャー画像toBinary0(ByRef 登録テクスチャーlist As List(Of Tuple(Of Integer, String, Boolean, Single))) As List(Of Byte)
        Dim result As New List(Of Byte)
        'テクスチャー情報部
        'テクスチャー番号32～と画像ファイル名、描画フラグ、倍率、0終端で1セット

        Dim テクスチャー番号 As Integer
        Dim 描画フラグ As Boolean
        Dim magnif As Single
        Dim 登録テクスチャーw, 登録テクスチャーh As Integer
        Dim resizerate As Single

        For Each p In 登録テクスチャーlist
            テクスチャー番号 = p.Item1
            If テクスチャー番号 < 1 Then Continue For
            If テクスチャー番号 > OpenGL_最大テクスチャー数 - 1 Then Continue For
            描画フラグ = p.Item3
            magnif = p.Item4
            Try
                If Not IO.File.Exists(p.Item2) Then Continue For
                Dim arr1 As Byte()
                ' Using releases the image file and the bitmaps once the bytes are taken.
                Using 登録テクスチャーbm As Bitmap = Bitmap.FromFile(p.Item2)
                    登録テクスチャーw = 登録テクスチャーbm.Width
                    登録テクスチャーh = 登録テクスチャーbm.Height
                    If 登録テクスチャーw = 0 Then Continue For
                    ' Wider images are scaled to 1000 pixels wide, keeping the ratio: 2000 x 1500
                    ' gives a rate of 0.5 and a 1000 x 750 thumbnail.
                    If 登録テクスチャーw > 1000 Then
                        resizerate = 1000 / 登録テクスチャーw
                        Using 縮小bm = 登録テクスチャーbm.GetThumbnailImage(登録テクスチャーw * resizerate, 登録テクスチャーh * resizerate, Nothing, IntPtr.Zero)
                            arr1 = ImageToByteArray(縮小bm)
                        End Using
                    Else
                        arr1 = ImageToByteArray(登録テクスチャーbm)
                    End If
                End Using

                ' Texture 1 gets lead byte 32, so the lead byte never collides with the record
                ' mode bytes, all of which are below 32.
                result.Add(32 + テクスチャー番号 - 1)
                ' The full path is written as Shift-JIS, matching code page 932 used on read; the
                ' reader keeps only its file name.
                result.AddRange(文字列からbyte配列に(p.Item2))
                result.Add(0)
                ' The reader treats any nonzero byte as true.
                result.Add(CByte(描画フラグ))
                result.AddRange(BitConverter.GetBytes(magnif))
                result.AddRange(BitConverter.GetBytes(CDbl(arr1.Length)))
                result.AddRange(arr1)
            Catch ex As Exception
            End Try


        Next
        Return result
    End Function
    ''' <summary>
    ''' Returns Shift-JIS bytes with no terminator; the caller adds the zero byte.
    ''' </summary>
    Shared Function 文字列からbyte配列に(ByRef st As String) As Byte()
        Dim result As New List(Of Byte)
        Dim b() As Byte = System.Text.Encoding.GetEncoding("shift_jis").GetBytes(st)
        Dim p1 As Byte
        For Each p1 In b
            result.Add(p1)
        Next
        Return result.ToArray
    End Function
    ''' <summary>
    ''' ImageConverter chooses the encoding; テクスチャー画像読み込み処理 writes these bytes straight to a file.
    ''' </summary>
    Public Shared Function ImageToByteArray(img As Bitmap) As Byte()
        Dim imgConverter As New System.Drawing.ImageConverter
        Return DirectCast(imgConverter.ConvertTo(img, GetType(Byte())), Byte())
    End Function

End Class

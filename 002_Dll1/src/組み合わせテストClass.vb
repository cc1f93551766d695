' Finds the faces of a wire model whose handle points (GP.ハンドルポイント) are joined by lines
' (GP.線2D_arr), then orients them. Lips型探索 builds two-edge faces from pairs of lines sharing both
' endpoints, and a per-point adjacency list of (neighbour, line index) drives the search for
' triangles and quadrilaterals. Found faces are filtered (near-flat triangle pairs, excluded
' keys), merged into 多角形情報統合, and linked through shared lines in 面接続情報. Orientation then spreads
' depth-first through each connected cluster using the FG1 marks 0→1→2. 三角形四角形抽出0_状態保存 wraps the
' extraction so texture attributes survive it, matched by sorted vertex keys.
Imports OpenTK

Public Class 組み合わせテストClass

    ''' <summary>
    ''' Set of detected face elements that stops the same face being added twice to 多角形表現list; the
    ''' flat-pair filter removes faces from it, and the list is then pruned to match.
    ''' </summary>
    Public Shared Property 多角形HashList As New HashSet(Of 多角形要素001)

    Public Shared Property 多角形表現list As New List(Of 多角形表現Class)
    ''' <summary>
    ''' Two-edge faces built by Lips型探索 from two lines with the same endpoints.
    ''' </summary>
    Public Shared Property Lips形表現list As New List(Of Lips型表現Class)
    ''' <summary>
    ''' Clones of faces whose key is in GP.除外多角形hash, moved here out of the main lists by 除外多角形処理.
    ''' </summary>
    Public Shared Property 多角形表現list_被除外 As New List(Of 多角形表現Class)
    Public Shared Property Lips形表現list_被除外 As New List(Of Lips型表現Class)

    ''' <summary>
    ''' Triangles, quadrilaterals and Lips faces in one list; its indices are what 面接続情報 and the FG1
    ''' marks refer to.
    ''' </summary>
    Public Shared Property 多角形情報統合 As New List(Of 多角形基本Class)
    ''' <summary>
    ''' One entry per face of 多角形情報統合, holding (neighbour face index, shared line index) pairs;
    ''' filled by 面接続情報設定.
    ''' </summary>
    Public Shared Property 面接続情報 As New List(Of List(Of Tuple(Of Integer, Integer)))

    Public Shared Property 三角形ポリゴンarr As New List(Of Point3DUser)

    ''' <summary>
    ''' Returns the line index for the edge between two points, whatever order they are given in. A
    ''' Lips face on those two points answers with its 直線に近い辺; otherwise the result is the first
    ''' line stored with the smaller index as 起点Index and the larger as 終点Index, or -1 when there is
    ''' none.
    ''' </summary>
    Private Shared Function 辺探索(ByVal i1 As Integer, i2 As Integer) As Integer
        Dim 頂点小 As Integer
        Dim 頂点大 As Integer
        If i1 < i2 Then
            頂点小 = i1
            頂点大 = i2
        Else
            頂点小 = i2
            頂点大 = i1
        End If
        ' Lips 頂点 holds {起点, 終点, 制御点} of its Bezier line, so only the first two entries are
        ' compared with the ordered pair.
        Dim Lips型面 As Lips型表現Class = Lips形表現list.Find(Function(ByVal c As Lips型表現Class) c.頂点(0) = 頂点小 AndAlso c.頂点(1) = 頂点大)
        If Lips型面 IsNot Nothing Then Return Lips型面.直線に近い辺

        Return GP.線2D_arr.FindIndex(Function(ByVal c As 線2D_class) c.起点Index = 頂点小 AndAlso c.終点Index = 頂点大)
    End Function
    ''' <summary>
    ''' Does the same lookup as 辺探索, but reads the per-point adjacency list instead of scanning
    ''' every line. When several lines join the pair, the first one recorded wins; -1 means the pair
    ''' is not joined.
    ''' </summary>
    Private Shared Function 辺探索2(ByVal i1 As Integer, i2 As Integer, ByRef 線接続情報0 As List(Of List(Of Tuple(Of Integer, Integer)))) As Integer
        Dim 頂点小 As Integer
        Dim 頂点大 As Integer
        If i1 < i2 Then
            頂点小 = i1
            頂点大 = i2
        Else
            頂点小 = i2
            頂点大 = i1
        End If
        Dim Lips型面 As Lips型表現Class = Lips形表現list.Find(Function(ByVal c As Lips型表現Class) c.頂点(0) = 頂点小 AndAlso c.頂点(1) = 頂点大)
        If Lips型面 IsNot Nothing Then Return Lips型面.直線に近い辺

        Dim c_線番号 As Tuple(Of Integer, Integer)
        ' Each accepted line is recorded under both of its endpoints, so looking in the smaller
        ' point's list is enough.
        c_線番号 = 線接続情報0(頂点小).Find(Function(ByVal c As Tuple(Of Integer, Integer)) c.Item1 = 頂点大)
        If c_線番号 IsNot Nothing Then
            Return c_線番号.Item2
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Snapshot of the faces taken before re-extraction; their texture attributes are copied onto
    ''' the rebuilt faces afterwards.
    ''' </summary>
    Public Shared Property 多角形テクスチャー保存情報1 As New List(Of 多角形表現Class)
    Public Shared Property 多角形テクスチャー保存情報2 As New List(Of Lips型表現Class)
    ''' <summary>
    ''' Sorted vertex key for each entry of 多角形テクスチャー保存情報2, at the same index.
    ''' </summary>
    Public Shared Property 多角形テクスチャー保存情報2s As New List(Of String)


    ''' <summary>
    ''' Mode 1 keeps textures across the re-extraction; any other mode rebuilds the faces without
    ''' restoring anything. Both then show the stopwatch time, which 三角形四角形抽出0 restarts.
    ''' </summary>
    Public Shared Sub 三角形四角形抽出(mode As Integer)

        If mode = 1 Then
            三角形四角形抽出0_状態保存(Nothing)
        Else
            三角形四角形抽出0()
        End If

        GP.MainW_LB3.Content = myStopWatch.get経過時間()
    End Sub
    ''' <summary>
    ''' With cs1 given, the snapshot taken earlier is renumbered through cs1 (old point index → new
    ''' index) and its edges and keys are rebuilt. With Nothing, a fresh snapshot is taken instead.
    ''' Both paths then re-extract, and each snapshot entry passes its texture attributes to the
    ''' current face with the same key.
    ''' </summary>
    Public Shared Sub 三角形四角形抽出0_状態保存(ByRef cs1() As Integer)
        Dim Is一致 As Boolean
        Dim tmp3 As String
        Dim tmp2 As String
        Dim 一致idx As Integer
        Dim tmpFG As Boolean = False
        If cs1 IsNot Nothing Then tmpFG = True
        If tmpFG Then
            Dim 多角形表現0tmp As 多角形表現Class
            Dim tmpia() As Integer
            For i1 As Integer = 0 To 多角形テクスチャー保存情報1.Count - 1

                多角形表現0tmp = 多角形テクスチャー保存情報1(i1)
                ' The array is the face's own 頂点 array, so the loop below rewrites the snapshot
                ' face in place; assigning it back stores the same array.
                tmpia = 多角形表現0tmp.頂点

                For i2 As Integer = 0 To tmpia.Count - 1
                    ' e.g. cs1 = {0, 2, 1} turns vertices {0, 1, 2} into {0, 2, 1}.
                    tmpia(i2) = cs1(tmpia(i2))
                Next
                多角形テクスチャー保存情報1(i1).頂点 = tmpia

                ' Edges are looked up again with the new indices in the current GP.線2D_arr;
                ' anything other than three corners is treated as four.
                If 多角形表現0tmp.頂点.Count = 3 Then
                    多角形テクスチャー保存情報1(i1).辺 = New Integer() {辺探索(tmpia(0), tmpia(1)), 辺探索(tmpia(1), tmpia(2)), 辺探索(tmpia(2), tmpia(0))}
                Else
                    多角形テクスチャー保存情報1(i1).辺 = New Integer() {辺探索(tmpia(0), tmpia(1)), 辺探索(tmpia(1), tmpia(2)), 辺探索(tmpia(2), tmpia(3)), 辺探索(tmpia(3), tmpia(0))}
                End If

                ' The key is built from a sorted copy, so the corner order does not matter: {5, 2,
                ' 7} and {7, 5, 2} both give the key of {2, 5, 7}.
                Dim tmpic(多角形表現0tmp.角数 - 1) As Integer
                Array.Copy(tmpia, tmpic, 多角形表現0tmp.角数)
                Array.Sort(tmpic)
                多角形テクスチャー保存情報1(i1).頂点str = 多角形表裏反転Class.頂点配列toString(tmpic)
            Next


            Dim Lips型表現1 As Lips型表現Class

            For i1 As Integer = 0 To 多角形テクスチャー保存情報2.Count - 1

                Lips型表現1 = 多角形テクスチャー保存情報2(i1)
                tmpia = Lips型表現1.頂点
                For i2 As Integer = 0 To tmpia.Count - 1
                    tmpia(i2) = cs1(tmpia(i2))
                Next
                多角形テクスチャー保存情報2(i1).頂点 = tmpia


                ' The same sorted key is stored on the Lips face and in 多角形テクスチャー保存情報2s at the
                ' same index, keeping the two lists aligned.
                Dim tmpib2(Lips型表現1.頂点.Length - 1) As Integer
                Array.Copy(tmpia, tmpib2, Lips型表現1.頂点.Length)
                Array.Sort(tmpib2)
                tmp2 = 多角形表裏反転Class.頂点配列toString(tmpib2)
                多角形テクスチャー保存情報2(i1).頂点str = tmp2

                多角形テクスチャー保存情報2s(i1) = tmp2
            Next
        Else
            多角形テクスチャー保存情報1.Clear()
            多角形テクスチャー保存情報2.Clear()
            多角形テクスチャー保存情報2s.Clear()

            ' Entries are added by reference; the extraction below clears the live lists and fills
            ' them with new objects, so the snapshot keeps the old ones.
            For Each just1 As 多角形表現Class In 多角形表現list
                多角形テクスチャー保存情報1.Add(just1)
            Next

            Dim tmp4() As Integer
            For Each just2 As Lips型表現Class In Lips形表現list
                多角形テクスチャー保存情報2.Add(just2)

                tmp4 = just2.頂点
                tmp2 = 多角形表裏反転Class.頂点配列toString(tmp4)
                just2.頂点 = tmp4

                ' The string is parsed back and sorted, so the stored key does not depend on the
                ' order of the Lips corners.
                Dim tmp5 As Integer() = 多角形表裏反転Class.頂点文字列配列化(tmp2)
                Array.Sort(tmp5)
                tmp3 = 多角形表裏反転Class.頂点配列toString(tmp5)
                多角形テクスチャー保存情報2s.Add(tmp3)
            Next
        End If

        三角形四角形抽出0()

        Dim tmp1u As Integer
        For Each just In 多角形テクスチャー保存情報1
            ' Only the first face with an equal 頂点str gets the attributes; snapshot entries with
            ' no match are dropped.
            tmp1u = 多角形表現list.FindIndex(Function(ByVal c As 多角形表現Class) c.頂点str = just.頂点str)
            If tmp1u > -1 Then
                多角形表現list(tmp1u).テクスチャー関連属性コピー(just)
            End If
        Next

        Dim ss As Integer = 0
        Dim diffss As String
        Dim tmpia3(2) As Integer
        ' ss runs alongside this loop, so it indexes the Lips snapshot entry that owns key ss1.
        For Each ss1 In 多角形テクスチャー保存情報2s

            Is一致 = False
            一致idx = 0
            For Each just In Lips形表現list
                ' Sorts the first three corners of each current Lips face and compares them with
                ' the stored key; 一致idx counts the faces skipped before a match.
                Array.Copy(just.頂点, tmpia3, 3)
                Array.Sort(tmpia3)
                diffss = 多角形表裏反転Class.頂点配列toString(tmpia3)

                If ss1 = diffss Then
                    Is一致 = True
                    Exit For
                Else
                    一致idx = 一致idx + 1
                End If
            Next
            If Is一致 Then
                Lips形表現list(一致idx).テクスチャー関連属性コピー(多角形テクスチャー保存情報2(ss))
                ' After the copy, the edge nearest a straight line is worked out again for the
                ' matched face.
                Lips形表現list(一致idx).直線に近い辺設定()
            End If
            ss = ss + 1
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds every face list from the current points and lines, filters it, and orients the
    ''' faces cluster by cluster.
    ''' </summary>
    Public Shared Sub 三角形四角形抽出0()
        Dim 要素 As 多角形要素001

        ' One list per handle point of (neighbour point, line index); each accepted line appears
        ' in both endpoints' lists.
        Dim 線接続情報00 As New List(Of List(Of Tuple(Of Integer, Integer)))

        myStopWatch.init()
        myStopWatch.check("start")

        GP.最後にクリックされた点 = -1

        For i11 As Integer = 0 To GP.ハンドルポイント.Count - 1
            線接続情報00.Add(New List(Of Tuple(Of Integer, Integer)))
        Next
        Dim j11 As Integer = 0
        For Each c_線 In GP.線2D_arr
            ' A line that names a point beyond the handle list is left out, but j11 still
            ' advances, so stored line indices stay equal to positions in GP.線2D_arr.
            If c_線.起点Index > GP.ハンドルポイント.Count - 1 OrElse c_線.終点Index > GP.ハンドルポイント.Count - 1 Then
            Else
                線接続情報00(c_線.起点Index).Add(Tuple.Create(Of Integer, Integer)(c_線.終点Index, j11))
                線接続情報00(c_線.終点Index).Add(Tuple.Create(Of Integer, Integer)(c_線.起点Index, j11))
            End If
            j11 = j11 + 1
        Next


        ' The Lips search runs before the point-count check, so Lips faces are rebuilt even when
        ' the exit below is taken; that exit comes before the polygon lists are cleared.
        Lips型探索()
        Debug.Print("探索結果(lips).Count=" + Lips形表現list.Count.ToString)
        myStopWatch.check("Lips型探索完了")

        If GP.ハンドルポイント.Count < 3 Then Exit Sub

        多角形HashList.Clear()
        多角形表現list.Clear()

        ' n0 is the lowest point of the faces found from it, and only neighbours above it
        ' start a face, so the last point never starts one.
        For n0 As Integer = 0 To GP.ハンドルポイント.Count - 2

            ' Neighbours of n0 with a higher index; each one is a candidate second corner.
            Dim reg_kaku As New List(Of Integer)

            For Each lc1 As Tuple(Of Integer, Integer) In 線接続情報00(n0)
                If lc1.Item1 > n0 Then reg_kaku.Add(lc1.Item1)
            Next

            For Each n1 In reg_kaku
                ' Candidate third corners: neighbours of n1 other than n0 that are not joined to
                ' n0.
                Dim reg_kaku2 As New List(Of Integer)
                For Each lc2 As Tuple(Of Integer, Integer) In 線接続情報00(n1)
                    If lc2.Item1 <> n0 Then
                        ' n2 must not be joined to n0, so a quadrilateral with a drawn
                        ' diagonal is not listed here; its two triangles are found by the triangle
                        ' search below.
                        If 線接続情報00(lc2.Item1).Exists(Function(ByVal c As Tuple(Of Integer, Integer)) c.Item1 = n0) = False Then
                            reg_kaku2.Add(lc2.Item1)
                        End If
                    End If
                Next

                For Each n2 In reg_kaku2

                    Dim reg_kaku3 As New List(Of Integer)

                    For Each lc3 As Tuple(Of Integer, Integer) In 線接続情報00(n2)
                        If lc3.Item1 <> n1 AndAlso lc3.Item1 <> n2 Then
                            If 線接続情報00(lc3.Item1).Exists(Function(ByVal c As Tuple(Of Integer, Integer)) c.Item1 = n0) Then
                                reg_kaku3.Add(lc3.Item1)
                            End If
                        End If
                    Next

                    For Each n3 In reg_kaku3
                        要素 = New 多角形要素001(n0, n1, n2, n3)
                        ' One quadrilateral is reached from several starts and directions; this
                        ' Contains test, which relies on 多角形要素001's equality, keeps a single copy.
                        If 多角形HashList.Contains(要素) = False Then
                            多角形表現list.Add(多角形表現list作成(要素, 線接続情報00))
                        End If
                        多角形HashList.Add(要素)
                    Next
                Next


                Dim reg_kaku7 As New List(Of Integer)

                For Each lc1 As Tuple(Of Integer, Integer) In 線接続情報00(n1)
                    If lc1.Item1 > n1 Then
                        ' Requiring lc1.Item1 > n1 > n0 means each triangle is found once,
                        ' from its lowest point, with its points in ascending order.
                        If 線接続情報00(lc1.Item1).Exists(Function(ByVal c As Tuple(Of Integer, Integer)) c.Item1 = n0) = True Then
                            reg_kaku7.Add(lc1.Item1)
                        End If
                    End If
                Next
                For Each n2 In reg_kaku7
                    要素 = New 多角形要素001(n0, n1, n2)
                    If 多角形HashList.Contains(要素) = False Then
                        多角形表現list.Add(多角形表現list作成(要素, 線接続情報00))
                    End If
                    多角形HashList.Add(要素)
                Next
            Next

        Next
        myStopWatch.check("多角形検出完了")

        Debug.Print("多角形検出完了")

        '線分の両側3角形が一平面の場合、'多角形検出もれ
        '線分の両側多角形が一平面の場合、'つまり、f1のなす角と、f2のなす角が180のときは削除
        If GP.MainW_CB_多角形検索高速化.IsChecked Then
        Else
            ' Each entry holds (line index, triangle A, triangle B) for two triangles sharing that
            ' line. Two triangles on a line give one pair and three give all three pairs; other
            ' counts are ignored.
            Dim src_List As New List(Of Tuple(Of Integer, 多角形要素001, 多角形要素001))
            Dim f_list As New List(Of 多角形要素001)
            For c_線番号 As Integer = 0 To GP.線2D_arr.Count - 1
                f_list.Clear()
                Dim c_線 = GP.線2D_arr(c_線番号)
                For Each just In 多角形HashList
                    If just.頂点.Length = 3 AndAlso just.頂点.Contains(c_線.起点Index) AndAlso just.頂点.Contains(c_線.終点Index) Then
                        f_list.Add(just)
                    End If
                Next
                If f_list.Count = 2 Then
                    src_List.Add(Tuple.Create(Of Integer, 多角形要素001, 多角形要素001)(c_線番号, f_list(0), f_list(1)))
                Else
                    If f_list.Count = 3 Then
                        src_List.Add(Tuple.Create(Of Integer, 多角形要素001, 多角形要素001)(c_線番号, f_list(0), f_list(1)))
                        src_List.Add(Tuple.Create(Of Integer, 多角形要素001, 多角形要素001)(c_線番号, f_list(1), f_list(2)))
                        src_List.Add(Tuple.Create(Of Integer, 多角形要素001, 多角形要素001)(c_線番号, f_list(2), f_list(0)))
                    End If
                End If
            Next

            For Each just In src_List
                Dim v11 As Vector3 = get三角形法線2(just.Item2.頂点)
                Dim v12 As Vector3 = get三角形法線2(just.Item3.頂点)

                ' The absolute value ignores how each triangle is wound, so f6 is the angle
                ' between the two planes, 0 to 90 degrees.
                Dim f5 = Math.Abs(Vector3.Dot(v11, v12))

                Dim f6 As Single = 180 * (Math.Acos(f5) / Math.PI)
                ' Under 7 degrees the pair counts as flat and both triangles leave the set; e.g.
                ' normals 5 degrees apart give f6 ≈ 5.
                If f6 < 7 Then
                    多角形HashList.Remove(just.Item2)
                    多角形HashList.Remove(just.Item3)
                Else
                    ' Otherwise the four distinct corners of the pair, in the set's enumeration
                    ' order, form a quadrilateral element that is removed from the set if an equal
                    ' one is there.
                    Dim hs As New HashSet(Of Integer)
                    hs.Add(just.Item2.頂点(0))
                    hs.Add(just.Item2.頂点(1))
                    hs.Add(just.Item2.頂点(2))
                    hs.Add(just.Item3.頂点(0))
                    hs.Add(just.Item3.頂点(1))
                    hs.Add(just.Item3.頂点(2))
                    Dim tmpTH As New 多角形要素001(hs(0), hs(1), hs(2), hs(3))
                    多角形HashList.Remove(tmpTH)
                End If
            Next
            ' The faces removed from the set are dropped from the face list as well.
            Dim 残す頂点str As New HashSet(Of String)(多角形HashList.Select(Function(h) h.intArr2str))
            多角形表現list.RemoveAll(Function(c) Not 残す頂点str.Contains(c.頂点str))
        End If

        除外多角形削除()

        Debug.Print("探索結果(多角形).Count=" + 多角形表現list.Count.ToString)
        Debug.Print("探索結果(lips).Count=" + Lips形表現list.Count.ToString)


        Debug.Print("線2D_arr.Count:" + GP.線2D_arr.Count.ToString)
        Debug.Print("ハンドルポイント.Count:" + GP.ハンドルポイント.Count.ToString)


        除外多角形処理()


        多角形情報統合.Clear()
        多角形情報統合.AddRange(多角形表現list)
        多角形情報統合.AddRange(Lips形表現list)


        ' 塊list collects the faces of the cluster just walked, and 塊ID counts the passes that
        ' found any.
        Dim 塊list As New List(Of 多角形基本Class)
        Dim 塊ID As Integer = 0
        Dim 要素数 As Integer
        Dim idx As Integer
        Dim b_hantenn_status As Integer

        ' Orientation runs only when at least one face exists.
        If 多角形情報統合.Count < 1 Then
        Else

            面接続情報設定()

            多角形表裏反転Class.表裏反転要素作成(多角形情報統合)

            多角形表裏反転Class.表裏反転多角形list2.Clear()

            ' Each pass takes a face chosen by 反転対象多角形抽出4 together with a reference vertex string.
            ' When none is offered (negative index), the first unvisited face (FG1 = 0) becomes
            ' the seed, with no reference. The loop ends when no unvisited face is left.
            Dim tplS3 As Tuple(Of Integer, String)
            Dim hantenList As Boolean

            Do
                tplS3 = 多角形表裏反転Class.反転対象多角形抽出4(多角形情報統合)
                idx = tplS3.Item1
                If idx < 0 Then
                    hantenList = True
                    idx = 多角形情報統合.FindIndex(Function(ByVal c As 多角形基本Class) c.FG1 = 0)
                    If idx < 0 Then Exit Do
                Else
                    hantenList = False

                    ' Two-corner Lips faces are compared through their line indices rather than
                    ' their points.
                    If 多角形情報統合(idx).角数 = 2 Then

                        b_hantenn_status = 多角形表裏反転Class.正転逆転検出(多角形情報統合(idx).辺, 多角形表裏反転Class.頂点文字列配列化(tplS3.Item2))

                    Else

                        b_hantenn_status = 多角形表裏反転Class.正転逆転検出(多角形情報統合(idx).頂点, 多角形表裏反転Class.頂点文字列配列化(tplS3.Item2))

                    End If

                    ' A negative status goes back to the top of the loop without marking this face
                    ' or walking its cluster.
                    If b_hantenn_status < 0 Then Continue Do

                    ' An Integer used as a condition is True when nonzero, so a positive status
                    ' reverses the face and zero skips the reversal.
                    If b_hantenn_status Then GoTo 逆周り

                    If b_hantenn_status = 0 Then '以降の処理はスキップ
                        GoTo 逆周り後
                    End If
逆周り:
                    多角形情報統合(idx).逆周り処理()
                End If
逆周り後:

                多角形情報統合(idx).FG1 = 1
                多角形隣接探索_再帰処理(多角形情報統合, idx, 面接続情報)

                要素数 = 0
                塊list.Clear()


                ' Faces reached in this pass carry FG1 = 1; setting them to 2 puts them in this
                ' cluster only. 要素数 counts every face, so it is positive whenever the list is
                ' non-empty.
                For Each c1 As 多角形基本Class In 多角形情報統合
                    If c1.FG1 = 1 Then
                        c1.FG1 = 2
                        塊list.Add(c1)
                    End If
                    要素数 = 要素数 + 1
                Next
                If 要素数 > 0 Then 塊ID = 塊ID + 1
                ' Only clusters seeded without a reference are turned to face outward as a whole.
                If hantenList Then
                    塊逆周り処理(塊list)
                End If

            Loop

        End If

        myStopWatch.check("表裏処理完了")
        Debug.Print(" 塊の数 " + 塊ID.ToString)

        多角形表裏反転Class.要素第一次.Clear()
        ' Copies the faces collected in 表裏反転多角形list2 into 要素第一次.
        For Each just In 多角形表裏反転Class.表裏反転多角形list2
            多角形表裏反転Class.要素第一次.Add(just)
        Next

        ' Tool windows are refreshed only when they exist.
        If GP.多角形解除TB IsNot Nothing Then
            GP.多角形解除TB.多角形解除SetItemSource()
        End If

        If GP.多角形反転管理TB IsNot Nothing Then
            GP.多角形反転管理TB.多角形反転管理SetItemSource()
        End If
        myStopWatch.Dispサーマリー("三角形四角形抽出")

    End Sub
    ''' <summary>
    ''' Builds a face object from a corner element: it copies the corners and key, looks up each
    ''' edge's line through the adjacency lists, and marks whether all edges are straight.
    ''' </summary>
    Public Shared Function 多角形表現list作成(ByRef _多角形要素 As 多角形要素001, ByRef _線接続情報 As List(Of List(Of Tuple(Of Integer, Integer)))) As 多角形表現Class

        Dim kaku As Integer = _多角形要素.頂点.Length
        Dim ret As New 多角形表現Class(kaku)
        ret.FG1 = 0

        Dim c1() As Integer = _多角形要素.頂点
        c1.CopyTo(ret.頂点, 0)
        ret.頂点str = _多角形要素.intArr2str

        ' Three corners give edges (0,1), (1,2), (2,0); any other count is taken as four corners
        ' closing back to corner 0.
        If kaku = 3 Then
            ret.辺 = New Integer() {辺探索2(c1(0), c1(1), _線接続情報), 辺探索2(c1(1), c1(2), _線接続情報), 辺探索2(c1(2), c1(0), _線接続情報)}
        Else
            ret.辺 = New Integer() {辺探索2(c1(0), c1(1), _線接続情報), 辺探索2(c1(1), c1(2), _線接続情報), 辺探索2(c1(2), c1(3), _線接続情報), 辺探索2(c1(3), c1(0), _線接続情報)}
        End If

        Dim flg As Boolean = True
        For i As Integer = 0 To kaku - 1
            ' Edge indices past the end of the line list are skipped in the straightness test.
            If GP.線2D_arr.Count - 1 < ret.辺(i) Then Continue For

            ' A single Bezier edge makes Is全て直線 False.
            If GP.線2D_arr(ret.辺(i)).type1 = 線2DType1.ベジエ Then
                flg = False : Exit For
            End If

        Next
        ret.Is全て直線 = flg


        Return ret
    End Function
    Public Shared Sub 面接続情報設定()
        Dim tu As Tuple(Of Integer, Integer)
        Dim indexListList As List(Of List(Of Integer))

        Dim s1 As Integer
        Dim s2 As Integer

        indexListList = New List(Of List(Of Integer))
        For i As Integer = 0 To GP.線2D_arr.Count - 1
            indexListList.Add(New List(Of Integer))
        Next

        面接続情報.Clear()

        Dim i_count As Integer = 0

        For Each c In 多角形情報統合

            面接続情報.Add(New List(Of Tuple(Of Integer, Integer)))

            For Each just In c.辺

                indexListList(just).Add(i_count)
            Next

            i_count = i_count + 1
        Next

        i_count = 0

        For Each just In indexListList  'ListList 1つの線が幾つの面に参加しているか調べる。.
            If just.Count < 2 Then
            ElseIf just.Count = 2 Then
                tu = Tuple.Create(Of Integer, Integer)(just(0), i_count)
                面接続情報(just(1)).Add(tu)

                tu = Tuple.Create(Of Integer, Integer)(just(1), i_count)
                面接続情報(just(0)).Add(tu)
            Else
                For s1 = 0 To just.Count - 1
                    For s2 = 0 To just.Count - 1
                        If s1 = s2 Then
                            Continue For
                        End If
                        tu = Tuple.Create(Of Integer, Integer)(just(s1), i_count)
                        面接続情報(just(s2)).Add(tu)
                    Next
                Next

            End If

            i_count = i_count + 1
        Next

    End Sub
    ''' <summary>
    ''' Reverses a whole cluster when most of its faces point toward its centre. The centre is the
    ''' mean of the face centroids; each face's normal is compared with the direction from the
    ''' centre to its first corner. e.g. with 10 faces, 6 positive dot products give 0.6 &gt; 0.5
    ''' and all are reversed, while 5 give 0.5 and none are.
    ''' </summary>
    Public Shared Sub 塊逆周り処理(ByRef 多角形表現list1 As List(Of 多角形基本Class))

        If 多角形表現list1.Count < 1 Then Exit Sub

        Dim v1 As New Point3DUser(0, 0, 0)


        For Each c In 多角形表現list1
            Dim c_重心 = c.get重心()
            v1.x = v1.x + c_重心.x
            v1.y = v1.y + c_重心.y
            v1.z = v1.z + c_重心.z
        Next

        Dim 面数 As Integer
        面数 = 多角形表現list1.Count

        v1 = New Point3DUser(v1.x / 面数, v1.y / 面数, v1.z / 面数)

        Dim x_point As Point3DUser
        Dim ll As OpenTK.Vector3
        Dim j3 As Integer = 0
        For Each c In 多角形表現list1
            x_point = GP.ハンドルポイント(c.頂点(0)).point_3D
            ll = New Vector3(x_point.x - v1.x, x_point.y - v1.y, x_point.z - v1.z)
            ll.NormalizeFast()

            Dim dot As Single = Vector3.Dot(c.get法線(), ll)
            If dot > 0 Then j3 = j3 + 1 'ok
        Next

        ' "/" divides as floating point here, so the ratio is not truncated.
        If j3 / 多角形表現list1.Count > 0.5 Then
            For Each c In 多角形表現list1
                c.逆周り処理()
            Next
        End If

    End Sub

    ''' <summary>
    ''' Keeps in GP.除外多角形hash only the keys that still match a current face or Lips face, so keys of
    ''' faces that no longer exist are dropped.
    ''' </summary>
    Public Shared Sub 除外多角形削除()
        Dim hs As New HashSet(Of String)
        Dim str As String
        For Each just In 多角形表現list
            str = just.頂点str
            If GP.除外多角形hash.Contains(str) Then
                hs.Add(str)
            End If
        Next

        For Each just In Lips形表現list
            str = just.頂点str
            If GP.除外多角形hash.Contains(str) Then
                hs.Add(str)
            End If
        Next

        GP.除外多角形hash.Clear()
        GP.除外多角形hash.AddRange(hs)

    End Sub

    ''' <summary>
    ''' Unit normal of the first three corners from (p3 − p1) × (p2 − p1); swapping two corners
    ''' flips its sign. NormalizeFast gives an approximate length of 1.
    ''' </summary>
    Public Shared Function get三角形法線2(ByVal a1() As Integer) As Vector3

        Dim p1 As Point3DUser = GP.ハンドルポイント(a1(0)).point_3D
        Dim p2 As Point3DUser = GP.ハンドルポイント(a1(1)).point_3D
        Dim p3 As Point3DUser = GP.ハンドルポイント(a1(2)).point_3D

        Dim vs01 As Vector3 = New Vector3(p3.x - p1.x, p3.y - p1.y, p3.z - p1.z)
        Dim vs02 As Vector3 = New Vector3(p2.x - p1.x, p2.y - p1.y, p2.z - p1.z)

        Dim vs03 As Vector3 = Vector3.Cross(vs01, vs02)

        vs03.NormalizeFast()
        Return vs03
    End Function
    ''' <summary>
    ''' Returns (face index, line index) for every other face that lists any of this face's lines,
    ''' matched by reference; a face sharing two lines appears twice.
    ''' </summary>
    Private Shared Function 多角形隣接探索(ByVal 面id As Integer, ByRef 多角形情報統合 As List(Of 多角形基本Class)) As List(Of Tuple(Of Integer, Integer))
        Dim ret As New List(Of Tuple(Of Integer, Integer))
        Dim 隣接list As List(Of 多角形基本Class)
        Dim c_辺() As Integer = 多角形情報統合(面id).辺
        For i As Integer = 0 To c_辺.Length - 1
            隣接list = 多角形情報統合.FindAll(Function(ByVal c As 多角形基本Class) c.辺.Contains(c_辺(i)) = True)
            For Each c In 隣接list
                If c Is 多角形情報統合(面id) Then
                    Continue For
                Else
                    Dim idx As Integer = 多角形情報統合.FindIndex(Function(ByVal c4 As 多角形基本Class) c4 Is c)
                    If idx > -1 Then
                        ret.Add(Tuple.Create(Of Integer, Integer)(idx, c_辺(i)))
                    End If
                End If
            Next
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Walks a cluster depth first from an already marked face. Each unvisited neighbour is marked
    ''' 1, and the order in which both faces pass the shared line's endpoints is compared. If they
    ''' run it the same way, the neighbour is reversed so the two run it in opposite directions, and
    ''' the walk continues from it.
    ''' </summary>
    Public Shared Sub 多角形隣接探索_再帰処理(ByRef 多角形情報統合 As List(Of 多角形基本Class), 処理開始多角形id As Integer, ByRef 面接続情報 As List(Of List(Of Tuple(Of Integer, Integer))))
        Dim f1 As Integer
        Dim f2 As Integer

        For Each just In 面接続情報(処理開始多角形id)
            If 多角形情報統合(just.Item1).FG1 > 0 Then Continue For

            多角形情報統合(just.Item1).FG1 = 1
            Dim tpl1 As Tuple(Of Integer, Integer) = 多角形情報統合(処理開始多角形id).点通過順番(just.Item2)
            Dim tpl2 As Tuple(Of Integer, Integer) = 多角形情報統合(just.Item1).点通過順番(just.Item2)

            ' When either face gives no order for the shared line, this call returns at once, and
            ' the remaining neighbours of this face are not visited from here.
            If tpl1 Is Nothing OrElse tpl2 Is Nothing Then 'テストを入れる条件を満たしていないようだ。
                Return
            End If

            f1 = tpl1.Item1
            f2 = tpl1.Item2

            If tpl2.Item1 = f1 AndAlso tpl2.Item2 = f2 Then
                '逆周り
                多角形情報統合(just.Item1).逆周り処理()
            End If
            多角形隣接探索_再帰処理(多角形情報統合, just.Item1, 面接続情報)

        Next
    End Sub


    ''' <summary>
    ''' Moves every face whose key is in GP.除外多角形hash out of the main lists into the 被除外 lists as
    ''' clones; each Do loop repeats until no face with that key is left.
    ''' </summary>
    Public Shared Sub 除外多角形処理()

        多角形表現list_被除外.Clear()
        Lips形表現list_被除外.Clear()

        Dim P1 As 多角形表現Class
        Dim P2 As Lips型表現Class

        For Each s1 In GP.除外多角形hash
            Do
                P1 = 多角形表現list.Find(Function(ByVal c As 多角形表現Class) c.頂点str = s1)
                If P1 Is Nothing Then Exit Do
                多角形表現list_被除外.Add(P1.MakeClone)
                多角形表現list.Remove(P1)

            Loop
            Do
                P2 = Lips形表現list.Find(Function(ByVal c As Lips型表現Class) c.頂点str = s1)
                If P2 Is Nothing Then Exit Do
                Lips形表現list_被除外.Add(P2.MakeClone)
                Lips形表現list.Remove(P2)
            Loop
        Next

    End Sub
    ''' <summary>
    ''' Rebuilds the Lips faces. For each Bezier line, all lines with the same 起点Index and 終点Index
    ''' are found, the line itself included. If there are two or more, the indices of the first two
    ''' become a deduplicated "i,j" entry. A face is made for each entry whose lines only name
    ''' existing points.
    ''' </summary>
    Private Shared Sub Lips型探索()

        Lips形表現list.Clear()
        If GP.線2D_arr.Count < 2 Then Exit Sub
        Dim tmp1 As 線2D_class
        Dim tmp1Index As Integer
        Dim tmpL4 As Integer()

        Dim tmpL3 As New List(Of String)
        Dim index1 As Integer
        Dim index2 As Integer

        For Each outer In GP.線2D_arr
            tmp1 = outer
            Select Case tmp1.type1
                Case 線2DType1.ベジエ
                    Dim tmp3 As List(Of 線2D_class)
                    tmp3 = GP.線2D_arr.FindAll(Function(ByVal c As 線2D_class) c.起点Index = tmp1.起点Index AndAlso c.終点Index = tmp1.終点Index)
                    If tmp3.Count > 1 Then
                        index1 = GP.線2D_arr.FindIndex(Function(ByVal c As 線2D_class) c Is tmp3(0))
                        index2 = GP.線2D_arr.FindIndex(Function(ByVal c As 線2D_class) c Is tmp3(1))
                        Dim s1 As String = index1.ToString + "," + index2.ToString
                        If tmpL3.Contains(s1) = False Then tmpL3.Add(s1)
                    End If
                Case Else
                    ' Straight lines get their control-point index reset to -1, which the range
                    ' checks below rely on.
                    outer.制御点Index = -1
            End Select
        Next

        For Each s In tmpL3
            ' The "i,j" entry is parsed back into the two line indices.
            tmpL4 = 多角形表裏反転Class.頂点文字列配列化(s)
            If GP.線2D_arr(tmpL4(0)).起点Index > GP.ハンドルポイント.Count - 1 Then
                Continue For
            End If
            If GP.線2D_arr(tmpL4(0)).終点Index > GP.ハンドルポイント.Count - 1 Then
                Continue For
            End If

            If GP.線2D_arr(tmpL4(0)).type1 = 線2DType1.ベジエ AndAlso GP.線2D_arr(tmpL4(0)).制御点Index > GP.ハンドルポイント.Count - 1 Then
                Continue For
            End If

            If GP.線2D_arr(tmpL4(1)).起点Index > GP.ハンドルポイント.Count - 1 Then
                Continue For
            End If
            If GP.線2D_arr(tmpL4(1)).終点Index > GP.ハンドルポイント.Count - 1 Then
                Continue For
            End If

            If GP.線2D_arr(tmpL4(1)).type1 = 線2DType1.ベジエ AndAlso GP.線2D_arr(tmpL4(1)).制御点Index > GP.ハンドルポイント.Count - 1 Then
                Continue For
            End If

            Dim Lips型表現1 As New Lips型表現Class

            ' The face's corners come from whichever of the two lines is Bezier, the first one
            ' taking priority: {起点, 終点, 制御点}.
            If GP.線2D_arr(tmpL4(0)).type1 = 線2DType1.ベジエ Then
                tmp1Index = GP.線2D_arr(tmpL4(0)).制御点Index
                Lips型表現1.頂点 = New Integer() {GP.線2D_arr(tmpL4(0)).起点Index, GP.線2D_arr(tmpL4(0)).終点Index, tmp1Index}
            Else
                If GP.線2D_arr(tmpL4(1)).type1 = 線2DType1.ベジエ Then
                    tmp1Index = GP.線2D_arr(tmpL4(1)).制御点Index
                    Lips型表現1.頂点 = New Integer() {GP.線2D_arr(tmpL4(1)).起点Index, GP.線2D_arr(tmpL4(1)).終点Index, tmp1Index}
                End If
            End If

            If tmpL4(0) < tmpL4(1) Then
                Lips型表現1.辺 = New Integer() {tmpL4(0), tmpL4(1)}
            Else
                Lips型表現1.辺 = New Integer() {tmpL4(1), tmpL4(0)}
            End If

            ' The Lips key is built from its two line indices, sorted, not from its points.
            Dim tmp辺(2 - 1) As Integer
            Array.Copy(Lips型表現1.辺, tmp辺, 2)
            Array.Sort(tmp辺)
            Lips型表現1.頂点str = 多角形表裏反転Class.頂点配列toString(tmp辺)

            Lips型表現1.直線に近い辺設定()

            Lips形表現list.Add(Lips型表現1)

        Next

    End Sub

End Class

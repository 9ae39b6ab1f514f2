Imports Xunit

''' <summary>
''' The grouping and ordering the sheets' rows rest on.
''' </summary>
Public Class ViewTests
    ''' <summary>
    ''' The division id also serves as the division order. The class is fixed to 框架柱, and by default
    ''' the row is on floor 1 with no norm order, no value order and a result of 1.
    ''' </summary>
    Private Shared Function Row(label As String, fb As Integer, qd As Integer, qdde As Integer, Optional de As Integer = 0, Optional floor As Integer = 1, Optional valueOrder As String = "", Optional result As Double = 1) As DataResluts
        Dim r As DataResluts
        r.Gj_name = label
        r.fbid = fb
        r.fb_orderid = fb
        r.qd_orderid = qd
        r.qdde_orderid = qdde
        r.de_orderid = de
        r.floorfrom = floor
        r.value_orderid = valueOrder
        r.result = result
        r.cptclass = "框架柱"
        Return r
    End Function

    Private Shared Function Labels(list As ArrayList) As String()
        Return list.Cast(Of DataResluts)().Select(Function(r) r.Gj_name).ToArray()
    End Function

    <Fact>
    Public Sub AddFbQdDeTree_GroupsEachBillLineWithItsNormsByDivision()
        ' Rows are given out of order. In the expected groups, the division-1, bill-1 rows with no
        ' value order gather together: bill lines sorted by floor, then norms sorted by norm
        ' order. The C35 row forms its own group, then the second bill line follows, and division
        ' 2 comes last.
        Dim rows As New ArrayList From {
            Row("fb2 bill", 2, 1, 1), Row("norm de2", 1, 1, 2, de:=2), Row("norm de1", 1, 1, 2, de:=1),
            Row("bill floor2", 1, 1, 1, floor:=2), Row("bill floor1", 1, 1, 1), Row("second bill", 1, 2, 1),
            Row("bill C35", 1, 1, 1, valueOrder:="C35")}
        ' Passed as Nothing and read afterwards, so AddFbQdDeTree has to assign it through a
        ' reference parameter.
        Dim orderList As ArrayList = Nothing
        Call New FbQdDeView().AddFbQdDeTree(rows, True, False, orderList)
        Assert.Equal({
            New String() {"bill floor1", "bill floor2", "norm de1", "norm de2"},
            New String() {"bill C35"},
            New String() {"second bill"},
            New String() {"fb2 bill"}}, orderList.Cast(Of ArrayList)().Select(AddressOf Labels).ToArray())
    End Sub

    <Fact>
    Public Sub DataInsert_DropsNegativeAndZeroResultsKeepsManualNegativesAndAppliesChosenFloorsAndClasses()
        ' 0.0004 is expected to be dropped along with the negative result, so values this small
        ' count as zero.
        Dim results As New Collection From {Row("kept", 1, 1, 1, result:=2), Row("negative", 1, 1, 1, result:=-1), Row("zero", 1, 1, 1, result:=0.0004),
                                            Row("floor 2", 1, 1, 1, floor:=2, result:=3)}
        Dim manual As New Collection From {Row("manual negative", 1, 1, 1, result:=-1), Row("manual zero", 1, 1, 1, result:=0)}
        Dim list As New ArrayList
        Dim view As New FbQdDeView
        view.init(list, results, New Collection, manual, New Collection)
        view.DataInsert(False, False, False, False)
        ' Manual rows keep their negatives but still lose zeros, and floor 2 stays because no
        ' floor filter is on yet.
        Assert.Equal({"kept", "floor 2", "manual negative"}, Labels(list))
        Try
            ' floorCol and gjNameCol are shared state that the third DataInsert argument applies;
            ' they are cleared in Finally so they cannot leak into other tests.
            DataOutput.floorCol.Add("2", "2")
            view.DataInsert(False, False, True, False)
            Assert.Equal({"floor 2"}, Labels(list))
            ' Every row has the class 框架柱, so choosing only 框架梁 leaves nothing.
            DataOutput.gjNameCol.Add("框架梁", "框架梁")
            view.DataInsert(False, False, True, False)
            Assert.Empty(list)
        Finally
            DataOutput.floorCol.Clear()
            DataOutput.gjNameCol.Clear()
        End Try
    End Sub

    <Fact>
    Public Sub DataInsert_MergesMatchingBeamEntriesIntoOneLine()
        Using db As New ProjectDb()
            ' The merge path reads the global g_db, so it must be logged into the sample database
            ' first.
            g_db = New SqlDB.DbClass
            g_db.DbLogin(db.DbPath, "")
            Dim beams As New Collection
            ' Three entries of one beam on the same bill line: the two on floor 1 are expected to
            ' merge, and the floor 2 entry stays on its own.
            For Each spec In {(fid:=2, floor:=1, formula:="4*3", result:=12.0), (fid:=3, floor:=2, formula:="5*3", result:=15.0), (fid:=1, floor:=1, formula:="2*3", result:=6.0)}
                Dim beam = Row("KL1", 1, 1, 1, floor:=spec.floor, result:=spec.result)
                beam.cptclass = "框架梁"
                beam.qd_no = "010503002"
                beam.Gj_id = 2
                beam.fid = spec.fid
                beam.pfid = 1
                beam.formula = spec.formula
                beams.Add(beam)
            Next
            Dim list As New ArrayList
            Dim view As New FbQdDeView
            view.init(list, beams, New Collection, New Collection, New Collection)
            view.DataInsert(False, False, False, True)
            ' The merged formula is ordered by fid, so 2*3 (fid 1) comes before 4*3 (fid 2), each
            ' prefixed with the beam name. Its result is 6+12=18, while the single entry keeps its
            ' bare formula and its result of 15.
            Assert.Equal({"【KL1(梁)】2*3+【KL1(梁)】4*3", "5*3"}, list.Cast(Of DataResluts)().Select(Function(r) r.formula))
            Assert.Equal({18.0, 15.0}, list.Cast(Of DataResluts)().Select(Function(r) r.result))
        End Using
    End Sub
End Class

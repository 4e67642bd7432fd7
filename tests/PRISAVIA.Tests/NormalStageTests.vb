''' <summary>
''' Normal (composite) stage through the engine's public API (analyse, CalcGraphics). The slab is
''' 130 mm on a 60 mm trapezoidal deck (pitch 300, trough 120, crest 100, Ap 1500 mm²/m, yp 30,
''' py 350), one 3 m span on 200 mm supports, so Le = min(3, 2.8 + 0.13 - 0.03) = 2.9 m, no bar,
''' A193 mesh. Expected values are worked by hand from the clauses named in each test.
''' </summary>
Public Class NormalStageTests

    ' The shared slab on one 3 m span on 200 mm supports, unpropped, no bar.
    Private Shared Function NewSlab(ByVal code As Integer) As PRISAVIA.PRISAVIA_DLL.PRISAVIA
        Dim e = TestSlab.NewSlab(code)
        ' the BS fire check reads the temperature table: 500 °C, rows 0 to 60 minutes
        If code = 0 Then AddUniformFireTable(e)
        e.span2 = 0 : e.supwidth = 200 : e.deck_Prop = 0 : e.spanType = 1
        e.lLoad_ilo = 5 : e.lLoad_sfi = 0 : e.slab_continuity = 0 : e.bar_dia = 0
        Return e
    End Function

    Private Shared Sub Near(ByVal expected As Double, ByVal actual As Double)
        Assert.True(Math.Abs(expected - actual) <= 0.005 * Math.Abs(expected) + 0.001, "expected " & expected & ", got " & actual)
    End Sub

    ' Composite inertias, modular ratio 10, b = 1000, rib 533.3 mm/m (mean rib 160 of 300):
    ' uncracked x = 61.11 mm, Iu = 16.699e6; cracked 50x² = 1500(100 - x), x = 41.79, Ic = 8.515e6;
    ' deflection 5/384·q·Le⁴/(E·(Iu+Ic)/2) = 0.34785 mm per kPa with E = 210 kN/mm².
    Private Const Iu As Double = 16698889.0
    Private Const Ic As Double = 8515347.0
    Private Const DefPerKPa As Double = 0.34785

    ''' <summary>
    ''' BS 5950-4: bending 6.3 (525 kN in the deck, stress block 0.45 fcu: dc = 38.89, z = 80.56,
    ''' Mr = 42.29 kNm/m), vertical shear 6.5.1 (vc = 1.3407 at 100As/bd = 2.81, Vr = 71.50 kN/m),
    ''' shear bond 6.4 at Lv = Le/4 (Vs = 46.74 kN/m), imposed deflection 6.6, unity factors and the
    ''' deck's SLS stress under the wet concrete, M / (Ix / 30).
    ''' </summary>
    <Fact>
    Public Sub BS_single_span_resistances_and_deflection()
        Dim e = NewSlab(0)
        Assert.True(e.analyse(), e.Error_Message)
        Near(2.9, e.slab_Leff)
        Near(Iu, e.slab_Ixu)
        Near(Ic, e.slab_Ixc)
        Near(38.889, e.deck_dc)
        Near(42.292, e.ns_MrP)
        Dim w As Double = 1.4 * (e.lLoad_dld + e.lLoad_dlc + e.lLoad_reinft + 0.5) + 1.6 * 6
        Near(w * 2.9 ^ 2 / 8, e.ns_Map)
        Near(e.ns_Map / 42.292, e.ufs_ff)
        Near(71.503, e.ns_Vr)
        Near(w * 2.9 / 2 / 71.503, e.ufs_hh)
        Near(0.725, e.ns_Lv)
        Near(46.736, e.ns_VS)
        Near(e.ns_Vas / 46.736, e.ufs_gg)
        Near(w * 2.9 / 2 - 1.4 * (e.lLoad_dld + e.lLoad_dlcD + e.lLoad_reinft) * 0.5 * 2.9, e.ns_Vas)
        Near(6 * DefPerKPa, e.ns_def)
        Near(6 * DefPerKPa / (2900 / 350), e.ufs_jj)
        Near(6.5 * DefPerKPa / (2900 / 250), e.ufs_kk)
        Near(5 / 18 * Math.Sqrt(e.ns_defD), e.ufs_ll)
        Near((e.lLoad_dld + e.lLoad_dlcW + e.lLoad_reinft) * e.deck_leff ^ 2 / 8 * 30, e.cs_sigma_sag_sls)
        Assert.Equal(0.0F, e.ufs_pp)
    End Sub

    ''' <summary>
    ''' EN 1994-1-1: full-connection bending 9.7.2 (fcd = 0.85·25/1.5, x = 37.06, z = 81.47,
    ''' MRd = 42.77 kNm/m) against the worse of 6.10a and 6.10b, vertical shear 9.7.5 / EN 1992
    ''' 6.2.2 (k = 2, rho = 0.02: 47.16 + Pw 40 = 87.16 kN/m), total deflection.
    ''' </summary>
    <Fact>
    Public Sub EC_single_span_resistances_and_deflection()
        Dim e = NewSlab(1)
        Assert.True(e.analyse(), e.Error_Message)
        Near(42.772, e.ns_MrP)
        Dim G As Double = e.lLoad_dld + e.lLoad_dlc + e.lLoad_reinft + 0.5
        Dim w As Double = Math.Max(1.35 * G + 1.5 * 0.7 * 6, 0.925 * 1.35 * G + 1.5 * 6)
        Near(w * 2.9 ^ 2 / 8, e.ns_Map)
        Near(e.ns_Map / 42.772, e.ufs_ff)
        Near(87.156, e.ns_Vr)
        Near(w * 2.9 / 2 / 87.156, e.ufs_hh)
        Near(2, e.VertShear_k)
        Near(100, e.VertShear_dp)
        Near(6 * DefPerKPa, e.ns_def)
        Near(6.5 * DefPerKPa / (2900 / 250), e.ufs_kk)
    End Sub

    ''' <summary>
    ''' A 60 kN imposed point load on 100 x 100 mm at midspan, hc = 70 mm.
    ''' BS: perimeter 1.5·hc out 400 + 12·70 = 1240 mm, 96 kN on 86800 mm² = 1.106 N/mm² against
    ''' vc = 0.676 of the A193 mesh. EC: control perimeter 400 + 4π·70, v_Rd,c = 0.495 (v_min),
    ''' V_Rd = 44.34 kN against 1.5·60 = 90 kN.
    ''' </summary>
    <Theory>
    <InlineData(0, 86800.0, 1.10599, 0.67583, 1.63649)>
    <InlineData(1, 89575.2, 90.0, 44.3375, 2.02989)>
    Public Sub Point_load_governs_punching(ByVal code As Integer, ByVal shearA As Double, ByVal vmax As Double, ByVal vdes As Double, ByVal uf As Double)
        Dim e = NewSlab(code)
        Assert.True(e.addPointLoad(0, 60, 100, 0, 1500, 100))
        Assert.True(e.analyse(), e.Error_Message)
        Near(shearA, e.punch_shearA)
        Near(vmax, e.punch_punchVMax)
        Near(vdes, e.punch_punchVdes)
        Near(uf, e.ufs_pp)
        Assert.StartsWith("Load 1", e.punch_failLoad)
    End Sub

    ''' <summary>
    ''' BS 5950-4: a 20 kN imposed load on 100 x 10 mm at midspan spreads over bm = 100 + 2·70 =
    ''' 240 mm and, averaged over its length, be = bm + 2·(1 - x/L)·x = 1.69 m; it adds
    ''' 1.6·20·(2.9/4 - 0.01/8) / 1.69 = 13.704 kNm/m to the midspan moment.
    ''' </summary>
    <Fact>
    Public Sub BS_point_load_moment_over_the_averaged_width()
        Dim udl = NewSlab(0)
        Assert.True(udl.analyse(), udl.Error_Message)
        Dim m As Double = udl.ns_Map
        Dim e = NewSlab(0)
        Assert.True(e.addPointLoad(0, 20, 100, 0, 1450, 10))
        Assert.True(e.analyse(), e.Error_Message)
        Near(m + 13.704, e.ns_Map)
    End Sub

    ''' <summary>
    ''' The diagrams follow the analysis: midspan moment, end shear and midspan deflection under
    ''' BS (51 points, and 21 points through interpolation with a point load) and the Eurocodes,
    ''' also after the stages have been printed again (printCS clears the results, printNS redoes them).
    ''' </summary>
    <Theory>
    <InlineData(0, 51, False)>
    <InlineData(0, 21, True)>
    <InlineData(1, 51, False)>
    <InlineData(1, 21, True)>
    Public Sub CalcGraphics_diagrams_match_the_forces(ByVal code As Integer, ByVal n As Integer, ByVal pointLoad As Boolean)
        Dim e = NewSlab(code)
        If pointLoad Then e.addPointLoad(0, 20, 100, 0, 1450, 100)
        Assert.True(e.analyse(), e.Error_Message)
        Assert.True(e.printCS(), e.Error_Message)
        Assert.True(e.printNS(), e.Error_Message)
        Assert.True(e.CalcGraphics(n), e.Error_Message)
        Dim mid As Integer = (n + 1) \ 2
        Near(1.45, e.Position(mid))
        Near(-e.ns_Map, e.tM(mid))
        Near(e.ns_Va, Math.Abs(e.tV(1)))
        Near(-(e.ns_def + e.ns_defA + e.ns_defpr), e.DefT(mid))
        If code = 1 Then Near(-e.ns_MrP, e.tMplRd(mid))
    End Sub

    ''' <summary>
    ''' printCS runs the construction stage only, so it leaves the Eurocode normal-stage
    ''' deflection arrays at the length CalcGraphics reads.
    ''' </summary>
    <Fact>
    Public Sub EC_CalcGraphics_after_printCS()
        Dim e = NewSlab(1)
        Assert.True(e.analyse(), e.Error_Message)
        Assert.True(e.printCS(), e.Error_Message)
        Assert.True(e.CalcGraphics(51), e.Error_Message)
    End Sub

    ''' <summary>
    ''' EN 1994-1-1 partial connection (method 2, tau_u,Rd = 0.15): at the support Nc = 0 and the
    ''' resistance is the deck's Mpa = 6; at midspan Nc = 0.15·1000·1450 = 217.5 kN, x = 15.35,
    ''' z = 130 - x/2 - 30, Mpr = 1.25·6·(1 - 217.5/525) gives 24.47 kNm/m.
    ''' </summary>
    <Fact>
    Public Sub EC_partial_connection_resistance_along_the_span()
        Dim e = NewSlab(1)
        e.deck_LongShearMeth = 2
        Assert.True(e.analyse(), e.Error_Message)
        Assert.True(e.CalcGraphics(51), e.Error_Message)
        Near(-6, e.tMplRd(1))
        Near(-24.473, e.tMplRd(26))
        Near(24.473, e.ns_MrP)
        Assert.Equal(0.0F, e.ufs_gg)
    End Sub

    ''' <summary>
    ''' A parallel load is read back as its dead and live rows; an empty width list is filled with
    ''' each row's slab edge width from index 1, as the arrays are.
    ''' </summary>
    <Fact>
    Public Sub Parallel_load_read_back_with_its_slab_edge_width()
        Dim e = NewSlab(0)
        Assert.True(e.addParallelLoad(1, 2, 500, 10, 1000, 2000, 750))
        Assert.True(e.analyse(), e.Error_Message)
        Dim value(), b0(), tf(), start(), finish(), flag(), type() As Single
        Dim kind() As String
        Dim widths As New List(Of Single)
        Assert.True(e.getParallelLoad(value, kind, b0, tf, start, finish, widths, flag, type))
        Assert.Equal(New String() {Nothing, "S", "L"}, kind)
        Assert.Equal(New Single() {0, 750, 750}, widths.ToArray())
    End Sub

End Class

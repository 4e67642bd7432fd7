''' <summary>
''' Fire resistance through the engine's public API (analyse). The expected resistances are worked
''' by hand from the formulas of modFIRE for a 130 mm slab on a 60 mm trapezoidal deck (pitch 300,
''' trough 120, crest 100), two 3 m spans on 100 mm supports, 12 mm bars at 30-35 mm axis distance.
''' </summary>
Public Class FireTests

    Private Shared Function NewSlab(ByVal code As Integer, ByVal prd As Single) As PRISAVIA.PRISAVIA_DLL.PRISAVIA
        Dim e = TestSlab.NewSlab(code)
        e.fire_prd = prd
        Return e
    End Function

    Private Shared Sub Near(ByVal expected As Double, ByVal actual As Double)
        Assert.True(Math.Abs(expected - actual) <= 0.001 * Math.Abs(expected) + 0.0001, "expected " & expected & ", got " & actual)
    End Sub

    ' Ma = (SLW + FIL1 + FIL2)·Leff²/8 with Leff = max(3 - 0.1, 3 - 0.15) = 2.9 m, and UF = Ma/Mr.
    Private Shared Sub CheckFireMoment(ByVal e As PRISAVIA.PRISAVIA_DLL.PRISAVIA, ByVal psiFire As Single)
        Near(2.9, e.fire_Leff)
        Near(psiFire * 0.5 * 3.5, e.fire_FIL1)
        Near(0.5 * 3.5 + 1, e.fire_FIL2)
        Near((e.fire_SLW + e.fire_FIL1 + e.fire_FIL2) * 2.9 ^ 2 / 8, e.fire_Ma)
        Near(e.fire_Ma / e.fire_Mr, e.ufs_mm)
        Assert.Equal(-1.0F, e.fire_upLift)
    End Sub

    ''' <summary>
    ''' BS 5950 simple method (P056 mesh and deck, FireShallow): the 12 mm bar is not counted. At
    ''' 500 °C the A193 mesh keeps 0.67 (64.66 kN/m) and the deck 0.12 of 350 (43.85 kN/m); the mesh
    ''' axis is the 20 mm cover plus half the 7 mm wire, so
    ''' Msag = 64.66·(23.5 - 1.81) + 43.85·(130 - 1.81 - 27.98) = 5.797; the mesh over the support
    ''' gives Mhog; an end span carries M0 with M0 - Mh/2 + Mh²/(16·M0) = Ms.
    ''' </summary>
    <Theory>
    <InlineData(60.0F, 5.79718, 6.60027, 8.78747)>
    Public Sub BS_mesh_slab_simple_method(ByVal prd As Single, ByVal msag As Double, ByVal mhog As Double, ByVal mr As Double)
        Dim e = NewSlab(0, prd)
        AddUniformFireTable(e)
        Assert.True(e.analyse(), e.Error_Message)
        Near(msag, e.fire_Msag)
        Near(mhog, e.fire_Mhog)
        Near(mr, e.fire_Mr)
        CheckFireMoment(e, 1.0F)
    End Sub

    ''' <summary>
    ''' Eurocode mesh + deck method (UK NCCI) on an end span: mesh and residual deck strength in
    ''' sagging, mesh over the support in hogging, temperatures from the EN 1994-1-2 Annex D fits.
    ''' The fire imposed load takes psi1.
    ''' </summary>
    <Theory>
    <InlineData(60.0F, 5.97214, 3.83129, 7.7697)>
    Public Sub EC_mesh_deck_slab(ByVal prd As Single, ByVal msag As Double, ByVal mhog As Double, ByVal mr As Double)
        Dim e = NewSlab(1, prd)
        e.mesh_cover = 30
        Assert.True(e.analyse(), e.Error_Message)
        Near(msag, e.fire_Msag)
        Near(mhog, e.fire_Mhog)
        Near(mr, e.fire_Mr)
        CheckFireMoment(e, 0.5F)
    End Sub

    ''' <summary>
    ''' Eurocode standard method with no bar in the ribs: the bar branch has no bar force, so the
    ''' sagging resistance is 0 and the fire check fails.
    ''' </summary>
    <Fact>
    Public Sub EC_standard_method_without_bar()
        Dim e = NewSlab(1, 60)
        e.fire_EuroMeth = 0
        e.bar_dia = 0
        Assert.True(e.analyse(), e.Error_Message)
        Assert.Equal(0.0F, e.fire_Msag)
        Assert.True(e.ufs_mm > 1, "fire unity factor " & e.ufs_mm)
    End Sub

    ''' <summary>
    ''' BS fibre slab within the profile's maximum period: ABF on the moment-curvature table. On a
    ''' single span the midspan moment w·L²/8 is set against the largest sagging resistance of the
    ''' table (20 kNm; the last row is never read).
    ''' </summary>
    <Fact>
    Public Sub BS_fibre_slab_through_fibre_table()
        Dim e = NewSlab(0, 60)
        e.fire_Meth = 1
        e.spanType = 1
        e.slab_reinfType = 0
        e.mesh_type = "A142"
        AddFibreTable(e)
        Assert.True(e.analyse(), e.Error_Message)
        Assert.True(e.Out_fibre)
        Dim w As Double = e.fire_SLW + e.fire_FIL1 + e.fire_FIL2
        Near(-w * 3 ^ 2 / 8, e.FibreMaxSpanMom)
        Near(-20000000.0, e.Min_mom)
        Near(w * 3 ^ 2 / 8 / 20, e.Fire_UF1)
        Near(e.Fire_UF1, e.ufs_mm)
    End Sub

    ''' <summary>
    ''' BS fibre slab over two 3 m spans on the shipped table (MetFloor 60, 140 mm, 60 min, 30 kg).
    ''' ABF turns the support past its hogging peak, where the table's hogging branch falls.
    ''' </summary>
    <Fact>
    Public Sub BS_fibre_double_span_through_shipped_table()
        Dim e = NewSlab(0, 60)
        e.fire_Meth = 1
        e.slab_reinfType = 0
        e.mesh_type = "A142"
        e.slab_h = 140
        Dim file As String = IO.Path.Combine(IO.Path.GetDirectoryName(New Uri(GetType(FireTests).Assembly.CodeBase).LocalPath), "../../../../../TORVONIXDataResources/Data/MetFloor60 (30kg).txt")
        For Each row In IO.File.ReadAllLines(file).SkipWhile(Function(l) l <> "MetFloor60,140,60,0.9,NW,30,350").Skip(1).TakeWhile(Function(l) l.Split(","c).Length = 5)
            Dim v = row.Split(","c).Select(Function(x) Single.Parse(x, Globalization.CultureInfo.InvariantCulture)).ToArray()
            e.addFireFibreData(v(0), v(1), v(2), v(3), v(4))
        Next
        Assert.True(e.analyse(), e.Error_Message)
        Assert.True(e.Out_fibre)
        Assert.InRange(e.ufs_mm, 0.1F, 1.0F)
    End Sub

    ''' <summary>
    ''' Beyond the profile's maximum period the fibre analysis is not used: the slab is checked by
    ''' the fire engineering method (FireShallow) on the temperature table, here 500 °C throughout,
    ''' so the bar keeps 0.67 and the concrete 0.60 of their strength.
    ''' </summary>
    <Fact>
    Public Sub BS_fibre_slab_beyond_maximum_period()
        Dim e = NewSlab(0, 60)
        e.fire_Meth = 1
        e.slab_reinfType = 0
        e.mesh_type = "A142"
        e.bar_yr = 30
        e.fire_prdmax = 30
        AddFibreTable(e)
        AddUniformFireTable(e)
        Assert.True(e.analyse(), e.Error_Message)
        Assert.False(e.Out_fibre)
        Near(12.5495, e.fire_Msag)
        Near(4.93366, e.fire_Mhog)
        Near(14.9143, e.fire_Mr)
        Near(e.fire_Ma / e.fire_Mr, e.ufs_mm)
    End Sub

    ''' <summary>
    ''' Bar diameter to be calculated (1) under the fire engineering method: the smallest bar whose
    ''' fire check passes. With A193 over the support the end span carries 6.00 kNm/m with a 6 mm
    ''' bar and 8.58 kNm/m with an 8 mm bar, against a fire free moment of about 7.4 kNm/m.
    ''' </summary>
    <Fact>
    Public Sub BS_minimum_bar_for_fire()
        Dim e = NewSlab(0, 60)
        e.fire_Meth = 1
        e.lLoad_ilo = 2.5F
        e.bar_dia = 1
        e.bar_yr = 30
        AddUniformFireTable(e)
        Assert.True(e.analyse(), e.Error_Message)
        Assert.Equal("8", e.bar_CalculatedBar)
        Near(5.59723, e.fire_Msag)
        Near(8.58003, e.fire_Mr)
        Near(e.fire_Ma / e.fire_Mr, e.ufs_mm)
    End Sub

    ''' <summary>
    ''' Mesh to be calculated with a fire check that no mesh passes: the search does not turn the
    ''' failed check into a calculation error, and the fire unity factor is a result above 1.
    ''' </summary>
    <Fact>
    Public Sub EC_minimum_mesh_search_with_failing_fire_check()
        Dim e = NewSlab(1, 120)
        e.mesh_type = ""
        e.lLoad_ilo = 10
        Assert.True(e.analyse(), e.Error_Message)
        Assert.True(e.ufs_mm > 1, "fire unity factor " & e.ufs_mm)
    End Sub

    Private Shared Sub AddFibreTable(ByVal e As PRISAVIA.PRISAVIA_DLL.PRISAVIA)
        ' Phi (1/mm), moment (kNm), mean strain, deck force, deck moment: linear through the origin.
        e.addFireFibreData(-0.0002F, -20, 0.001F, 100, 2)
        e.addFireFibreData(-0.0001F, -10, 0.0005F, 80, 1.5F)
        e.addFireFibreData(-0.00001F, -1, 0.0001F, 20, 0.2F)
        e.addFireFibreData(0.00001F, 1, 0.0001F, 20, 0.2F)
        e.addFireFibreData(0.0001F, 8, 0.0005F, 60, 1)
        e.addFireFibreData(0.0002F, 10, 0.001F, 80, 1.5F)
    End Sub

End Class

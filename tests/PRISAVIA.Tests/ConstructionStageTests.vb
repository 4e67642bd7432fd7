Imports MB.Tools

''' <summary>
''' Construction stage through the engine class, filled as LorvaraCMFGDAController fills it.
''' Hand values: deck 0.1 kN/m2, concrete 0.1 m3/m2 at 2400 kg/m3 = 2.3544 kN/m2, mesh A142
''' 142e-6 * 7850 * 9.81e-3 * 2.3 = 0.025152 kN/m2, so the unfactored dead load is 2.479552 kN/m2.
''' </summary>
Public Class ConstructionStageTests

    Private Const DeadLoad As Double = 2.479552

    Private Shared Function NewEngine(code As Integer, span1 As Single, span2 As Single, Ix As Single, constLoad As Double) As PRISAVIA.PRISAVIA_DLL.PRISAVIA
        Dim p As New PRISAVIA.PRISAVIA_DLL.PRISAVIA()
        p.reset()
        p.curProject_icode = code
        p.span1 = span1
        p.span2 = span2
        p.spanType = If(span2 > 0, 2, 1)
        p.supwidth = 0
        p.deck_Prop = 0
        p.deck_h = 60 : p.deck_t = 0.9 : p.deck_st = 300 : p.deck_wtr = 120 : p.deck_wcr = 100
        p.deck_wt = 0.1 : p.deck_py = 350 : p.deck_Ix = Ix : p.deck_Ixh = Ix
        p.deck_EIhog_k = 1 : p.deck_EIhog_m = 0
        p.deck_MrP = 20 : p.deck_MrN = 20 : p.deck_Pw = 40 : p.deck_MfRd = 5 : p.deck_MplRd = 10
        p.deck_volume = 0.1
        p.pdlim = 10
        p.slab_h = 130 : p.slab_rhoW = 2400 : p.slab_rhoD = 2350
        p.mesh_type = "A142" : p.mesh_layer = 1
        p.psf_dead = 1.4 : p.psf_live = 1.6
        p.Europsf_gamma_G = 1.35 : p.Europsf_gamma_Q = 1.5 : p.Europsf_gamma_M0 = 1
        p.lLoad_cdLnP = 180 : p.lLoad_cdLAnP = 20 : p.lLoad_cdL = 130 : p.lLoad_cdLA = 30
        MetaPropertyExtender.SetMetaProperty(p.PrisaviaProject, "TORVONIXConstructionLoad", constLoad)
        Return p
    End Function

    <Fact>
    Public Sub SingleSpan_BothCodes_MatchSimpleBeam()
        'BS 5950-6, L = 3 m: w = 1.4 * 2.479552 + 1.6 * 1.5; M = wL^2/8, V = wL/2, d = 5/384 gL^4/EI
        Dim bs = NewEngine(0, 3, 0, 1500000, 1.5)
        Assert.True(bs.analyse())
        Dim w As Double = 1.4 * DeadLoad + 1.6 * 1.5
        Assert.Equal(w * 9 / 8, bs.cs_Map, 3)
        Assert.Equal(w * 3 / 2, bs.cs_Va, 3)
        Assert.Equal(5 / 384 * DeadLoad * 81 / (210 * 1.5) * 1000, bs.cs_def, 2)
        Assert.Equal(0, bs.lLoad_dlcp, 6)
        Assert.Equal(bs.cs_Map / 20, bs.ufs_aa, 4)

        'Eurocode: 3 m patch of 1.5 * 0.75 covers the span, plus 1.5 * 0.75 everywhere
        Dim ec = NewEngine(1, 3, 0, 1500000, 0.75)
        Assert.True(ec.analyse())
        w = 1.35 * (0.1 + 0.025152) + 1.5 * (0.75 + 0.75 + 2.3544)
        Assert.Equal(w * 9 / 8, ec.cs_Map, 3)
        Assert.Equal(w * 3 / 2, ec.cs_RLP, 3)
        Assert.Equal(5 / 384 * DeadLoad * 81 / (210 * 1.5) * 1000, ec.cs_def, 2)
        Assert.Equal(ec.cs_Va / ec.cs_Pw, ec.ufs_cc, 4)
    End Sub

    <Fact>
    Public Sub DoubleSpan_BothCodes_MatchContinuousBeam()
        'BS: two equal 3 m bays by coefficients, hogging 0.125 wL^2 with a third of the construction load
        Dim bs = NewEngine(0, 3, 3, 1500000, 1.5)
        Assert.True(bs.analyse())
        Dim U1 As Double = 1.4 * 0.1, q As Double = 1.4 * (2.3544 + 0.025152), c As Double = 1.6 * 1.5
        Assert.Equal((0.125 * (U1 + q) + 0.25 * c / 3) * 9, bs.cs_Man, 3)
        Assert.Equal((1.25 * (U1 + q) + 2.5 * c / 3) * 3, bs.cs_Va, 3)
        Assert.Equal(bs.cs_Man, bs.cs_ManW, 4)

        'Eurocode, no construction load: both bays loaded give wL^2/8 over the support and
        'reaction 1.25 wL; one bay loaded gives the sagging moment R^2/2w with R = 3w1/2 - M/3,
        'M = (w1 + w2) 9/16; the two-span deflection is 0.005416 gL^4/EI
        Dim ec = NewEngine(1, 3, 3, 1500000, 0)
        Assert.True(ec.analyse())
        Dim w1 As Double = 1.35 * 0.125152 + 1.5 * 2.3544, w2 As Double = 1.35 * 0.125152
        Dim R As Double = 1.5 * w1 - (w1 + w2) * 9 / 16 / 3
        Assert.Equal(w1 * 9 / 8, ec.cs_ManW, 2)
        Assert.Equal(1.25 * w1 * 3, ec.cs_VaWMaxReac, 2)
        Assert.Equal(R * R / 2 / w1, ec.cs_Map, 2)
        Assert.Equal(DeadLoad * 9 / 8, ec.cs_ManSLS, 2)
        Assert.Equal(0.005416 * DeadLoad * 81 / (210 * 1.5) * 1000, ec.cs_def, 1)
        'SLS sagging stress in the deck: 9/128 gL^2 of the end span over Ix / 60
        Assert.Equal(9 / 128 * DeadLoad * 9 * 1000000.0 / (1500000 / 60), ec.cs_sigma_sag_sls, 1)
    End Sub

    <Fact>
    Public Sub Ponding_AddsConcreteAndFailsDeflection()
        'Ix = 5e5: 24.906 mm without ponding > 13 mm (h/10), so 0.7 * 24.906 mm of concrete is added
        '(0.41046 kN/m2) and the deflection becomes 29.03 mm > 3000/130 = 23.08 mm
        Dim bs = NewEngine(0, 3, 0, 500000, 1.5)
        Assert.True(bs.analyse())
        Assert.Equal(24.906, bs.cs_def1, 2)
        Assert.Equal(0.41046, bs.lLoad_dlcp, 4)
        Assert.Equal(29.03, bs.cs_def, 1)
        Assert.Equal(29.03 / (3000 / 130), bs.ufs_ii, 2)
        Assert.True(bs.ufs_ii > 1)
    End Sub

    <Fact>
    Public Sub MissingDeckThickness_ReportsError()
        Dim p = NewEngine(0, 3, 0, 1500000, 1.5)
        p.deck_t = 0
        Assert.False(p.printCS())
        Assert.NotEqual(0, p.Error_Code)
        Assert.False(p.analyse())
    End Sub

End Class

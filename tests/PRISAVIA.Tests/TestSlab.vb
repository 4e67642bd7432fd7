''' <summary>
''' The engine as the normal-stage and fire tests fill it: a 130 mm slab on a 60 mm trapezoidal
''' deck (pitch 300, trough 120, crest 100, Ap 1500 mm²/m, yp 30, py 350), two 3 m spans on
''' 100 mm supports, 12 mm bars at 35 mm axis distance, A193 mesh, 60 minutes fire.
''' </summary>
Friend Module TestSlab

    Friend Function NewSlab(ByVal code As Integer) As PRISAVIA.PRISAVIA_DLL.PRISAVIA
        Dim e As New PRISAVIA.PRISAVIA_DLL.PRISAVIA()
        e.reset()
        e.curProject_icode = code
        e.iLocale = 1
        If code = 0 Then
            e.fire_Meth = 0
            e.psf_FIRE = 1.0F : e.psf_dead = 1.4F : e.psf_live = 1.6F : e.psf_sdead = 1.4F
        Else
            e.fire_EuroMeth = 1
            e.Europsf_gamma_G = 1.35F : e.Europsf_gamma_Q = 1.5F : e.Europsf_xi = 0.925F
            e.Europsf_psi0 = 0.7F : e.Europsf_psi1 = 0.5F : e.Europsf_psi2 = 0.3F
            e.Europsf_gamma_M0 = 1 : e.Europsf_gamma_M1 = 1 : e.Europsf_gamma_C = 1.5F : e.Europsf_gamma_S = 1.15F : e.Europsf_gamma_VS = 1.25F
        End If
        e.deck_LongShearMeth = 1
        e.fire_prd = 60 : e.fire_Pro = 0.5F : e.deck_pyFireMax = 350
        e.lLoad_cdL = 180 : e.lLoad_cdLA = 20 : e.lLoad_cdLnP = 180 : e.lLoad_cdLAnP = 20
        e.lLoad_idL = 350 : e.lLoad_idLA = 20 : e.lLoad_tdL = 250 : e.lLoad_tdLA = 30 : e.lLoad_NFL = 5

        e.span1 = 3 : e.span2 = 3 : e.supwidth = 100 : e.propWidth = 100 : e.deck_Prop = 1 : e.spanType = 2
        e.lLoad_ilo = 3.5F : e.lLoad_scs = 0.5F : e.lLoad_sfi = 0.5F : e.lLoad_ilp = 1

        e.slab_rhoD = 2350 : e.slab_rhoW = 2400 : e.slab_type = 0 : e.slab_h = 130 : e.slab_alpha = 10
        e.slab_class = "C25/30" : e.slab_fck = 25 : e.slab_fcu = 30 : e.slab_continuity = 1

        e.deck_h = 60 : e.deck_wtr = 120 : e.deck_wcr = 100 : e.deck_st = 300 : e.deck_tn = 0.9F : e.deck_t = 0.86F
        e.deck_ap = 1500 : e.deck_wt = 0.1F : e.deck_yp = 30 : e.deck_Ix = 1000000.0F : e.deck_Ixh = 900000.0F
        e.deck_MrP = 6 : e.deck_MrN = 5 : e.deck_Mr = 150 : e.deck_Kr = 0.05F : e.deck_tauuRD = 0.15F
        e.pdlim = 0 : e.deck_Pw = 40 : e.deck_WCC = 1 : e.deck_EIhog_k = 1 : e.deck_EIhog_m = 0
        e.typeofdeck = 1 : e.deck_py = 350 : e.deck_pyR = 350 : e.deck_intRadius = 5
        e.deck_MfRd = 2 : e.deck_MplRd = 6 : e.deck_PNA = 30 : e.deck_ape = 1500
        e.deck_FibreDataRefYield = 350 : e.fire_prdmax = 120

        e.stud_dia = 19 : e.stud_no = 0 : e.stud_use = False
        e.bar_dia = 12 : e.bar_py = 500 : e.bar_yr = 35
        e.slab_reinfType = 1 : e.mesh_cover = 20 : e.mesh_py = 500 : e.mesh_layer = 1 : e.mesh_type = "A193"
        Return e
    End Function

    ' Fire temperature table rows 1-6 (0, 30 and 60 minutes, normal and lightweight concrete),
    ' 500 °C at every depth; the engine stores the values times 10.
    Friend Sub AddUniformFireTable(ByVal e As PRISAVIA.PRISAVIA_DLL.PRISAVIA)
        For i As Integer = 1 To 6
            e.addFireData(50, 50, 50, 50, 50, 50, 50, 50, 50, 50)
        Next
    End Sub

End Module

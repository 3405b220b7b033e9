Imports ModelData.StationsClass1
Imports ModelData.globaldefinitions
Imports ModelData.mnd_class1

''' <summary>
''' Entry points that turn a finished computation into files. Each public routine either
''' dispatches on a format code to a writer in OutPut3 or forwards straight to one; the writing
''' itself happens there. The three dispatchers first copy the site and time settings into
''' module-level state, so a later call sees whatever the last dispatcher stored.
''' </summary>
Public Module output_x
  ''' <summary>
  ''' Writes the monthly summary for one site in the format chosen by formattyp. It stores
  ''' language, location, year and time-zone values in shared state, fills the month tables, then
  ''' calls exactly one OutPut3 monthly writer. A code with no matching Case writes nothing and
  ''' raises no error. All arguments are ByVal, so a writer cannot change the caller's variables,
  ''' only the shared state set here.
  ''' </summary>
  Public Sub output_m(ByVal latitudeT As Single, _
                      ByVal longitudeT As Single, _
                      ByVal altitudeT As Single, _
                      ByVal formattyp As Short, _
                      ByVal monsavename As String, _
                      ByVal drynr As Long, _
                      ByVal stramonindex As Short, _
                      ByVal tempindex As Short, _
                      ByVal sname As String, _
                      ByVal NStatghFlag As Short, _
                      ByVal NStatTaFlag As Short, _
                      ByVal NStatTdFlag As Short, _
                      ByVal NStatRRFlag As Short, _
                      ByVal NStatFFFlag As Short, _
                      ByVal NStatSdFlag As Short, _
                      ByVal NStatRdFlag As Short, _
                      ByVal flneigdeg As Short, _
                      ByVal flazideg As Short, _
                      ByVal nr_cold_days As Short, _
                      ByVal nr_hot_days As Short, _
                      ByVal phpp_means_hot As Short, _
                      ByVal phpp_means_cold As Short, _
                      ByVal Prn_Strahlungsregion As String, _
                      ByVal ta_extra As Short, _
                      ByVal gh_extra As Short, _
                      ByVal randomseed As Short, _
                      ByVal phpp_runs As Short, _
                      ByVal imp_gh As Short, _
                      ByVal taimp As Short, _
                      ByVal sindex As String, _
                      ByVal bn_quality As Single, _
                      ByVal gh_quality_Ip As Single, _
                      ByVal gh_qualityM As Single, _
                      ByVal gh_variability As Single, _
                      ByVal gk_quality As Single, _
                      ByVal tt_quality_Ip As Single, _
                      ByVal gh_trendM As Single, _
                      ByVal shf As Boolean, _
                      ByVal shhf As Boolean, _
                      ByVal shhif As Boolean, _
                      ByVal ghmaxf As Boolean, _
                      ByVal fix_albedo As Short, _
                      ByVal styp As Short, _
                      ByVal period_adaption As Short, _
                      ByVal period_adaptionR As Short, _
                      ByVal lang As Short, _
                      ByVal gen_variante As Short, _
                      ByVal tempvariante As Short, _
                      ByVal diffuse_model As Short, _
                      ByVal yeary As Short, _
                      ByVal shfgt5 As Boolean, _
                      ByVal lokal As Short, _
                      ByVal snmax As Single, _
                      ByVal snowdaysmorning As Single, _
                      ByVal datadir As String, _
                      ByVal useranz As Short, _
                      ByVal paramx As ParameterSet, _
                      ByVal WindIndex As Short, _
                      ByVal mnreg As Short, _
                      ByVal skuerzel As String, _
                      ByVal taminsia As Single, _
                      ByVal tzone As Single, _
                      ByVal izrmt As Single)

    ' Language is module-level and is overwritten on every call. It is set ahead of the
    ' month-name calls; keep it first if those calls read it.
    Language = lang

    ' These three run on every entry, before any writer is chosen, so the month tables are
    ' filled whichever format follows.
    Call DayNrofMonth()
    ' Monatsname and Monatsname_X take no arguments, so any input they use, such as Language, has
    ' to be in shared state already. All three table routines finish before any monthly writer
    ' below is reached.
    Call Monatsname()
    ' Monatsname_X always runs right after Monatsname. The other two dispatchers keep the same
    ' order, so the month tables are built the same way whichever entry point runs.
    Call Monatsname_X()

    ' Location goes into shared state rather than being passed down. None of the writer calls
    ' below take latitude, longitude or altitude as arguments.
    latitude = latitudeT
    ' longitude is stored in degrees first, and lonrad is derived from it two lines further down.
    ' A value such as 8.5 therefore exists in shared state in both degrees and radians.
    longitude = longitudeT
    ' altitude is stored as given, with no converted copy. None of the monthly writer calls below
    ' take it as an argument.
    altitude = altitudeT
    ' This reads latitude and longitude as just assigned, so these two lines must stay after the
    ' assignments; moved earlier they would convert the previous call's values. 0.01745329 is
    ' pi/180 to eight places: 47.5 degrees gives 0.8290 rad and -122.4 degrees gives -2.1363
    ' rad. The truncation error is about 2e-8 rad at 90 degrees, below Single precision.
    latrad = latitude * 0.01745329
    ' This uses the same factor as latrad: 8.5 degrees gives 8.5 * 0.01745329 = 0.14835 rad. A
    ' negative longitude keeps its minus sign through the multiplication, so no separate east/west
    ' handling is needed here.
    lonrad = longitude * 0.01745329
    ' yearx, IZZone and IZRM are also stored in shared state and are not passed to the writers.
    ' No range check is made on the year or on the time-zone values.
    yearx = yeary
    ' yeary is a Short, so any year up to 32767 is stored unchanged. output_m does not derive
    ' leap-year flags from yearx. Only output_h fills sy from it.
    IZZone = tzone
    ' IZRM and IZZone remain in shared state after this call returns. output_galnelio and the
    ' output_*minuX routines set neither value, so during their calls these still hold what the
    ' last dispatcher stored.
    IZRM = izrmt

    ' formattyp selects the target format. Codes 20, 25, 40 to 89, 100, anything below 1 and
    ' anything above 101 match no Case, and there is no Case Else, so the call returns without
    ' writing a file. output_prev and output_h use the same code values, but each of the three
    ' routines covers a different subset.
    Select Case formattyp

      ' Most monthly writers take the same 45 arguments in the same order. Visual Basic passes
      ' them by position, so a change to one writer's signature must be mirrored at its call
      ' here. UseImportedTemperature is not a parameter of output_m, so each writer receives the
      ' value held in shared state when the call is made. formattyp is passed along as well, so
      ' a writer reached from more than one code can tell those codes apart.
      Case 1
        ' Code 1 sends the common 45 arguments with nothing appended. The same code reaches
        ' StandardOutMon in output_prev, and Standardoutput or Standardday in output_h, so code 1
        ' has a writer in each of the three dispatchers.
        Call OutPut3.StandardMonSave(monsavename, _
                                     drynr, _
                                     stramonindex, _
                                     tempindex, _
                                     sname, _
                                     NStatghFlag, _
                                     NStatTaFlag, _
                                     NStatTdFlag, _
                                     NStatRRFlag, _
                                     NStatFFFlag, _
                                     NStatSdFlag, _
                                     NStatRdFlag, _
                                     flneigdeg, _
                                     flazideg, _
                                     nr_cold_days, _
                                     nr_hot_days, _
                                     phpp_means_hot, _
                                     phpp_means_cold, _
                                     Prn_Strahlungsregion, _
                                     ta_extra, _
                                     gh_extra, _
                                     randomseed, _
                                     phpp_runs, _
                                     imp_gh, _
                                     UseImportedTemperature, _
                                     sindex, _
                                     bn_quality, _
                                     gh_quality_Ip, _
                                     gh_qualityM, _
                                     gh_variability, _
                                     gk_quality, _
                                     tt_quality_Ip, _
                                     gh_trendM, _
                                     shf, _
                                     shhf, _
                                     shhif, _
                                     ghmaxf, _
                                     fix_albedo, _
                                     formattyp, _
                                     styp, _
                                     period_adaption, _
                                     period_adaptionR, _
                                     gen_variante, _
                                     tempvariante, _
                                     diffuse_model)

      ' Code 2 maps to HeliosOutMon in output_prev. In output_h it maps to HeliosOutput, which
      ' receives savename and nothing else.
      Case 2
        ' The 45 arguments are matched by position only. nr_cold_days and nr_hot_days are adjacent
        ' Shorts, so swapping them in this list would still compile and would simply exchange the
        ' two values HeliosMonSave receives.
        Call OutPut3.HeliosMonSave(monsavename, _
                                   drynr, _
                                   stramonindex, _
                                   tempindex, _
                                   sname, _
                                   NStatghFlag, _
                                   NStatTaFlag, _
                                   NStatTdFlag, _
                                   NStatRRFlag, _
                                   NStatFFFlag, _
                                   NStatSdFlag, _
                                   NStatRdFlag, _
                                   flneigdeg, _
                                   flazideg, _
                                   nr_cold_days, _
                                   nr_hot_days, _
                                   phpp_means_hot, _
                                   phpp_means_cold, _
                                   Prn_Strahlungsregion, _
                                   ta_extra, _
                                   gh_extra, _
                                   randomseed, _
                                   phpp_runs, _
                                   imp_gh, _
                                   UseImportedTemperature, _
                                   sindex, _
                                   bn_quality, _
                                   gh_quality_Ip, _
                                   gh_qualityM, _
                                   gh_variability, _
                                   gk_quality, _
                                   tt_quality_Ip, _
                                   gh_trendM, _
                                   shf, _
                                   shhf, _
                                   shhif, _
                                   ghmaxf, _
                                   fix_albedo, _
                                   formattyp, _
                                   styp, _
                                   period_adaption, _
                                   period_adaptionR, _
                                   gen_variante, _
                                   tempvariante, _
                                   diffuse_model)

      ' Code 3 has the largest hourly counterpart: output_h calls two DOE writers for it.
      ' output_prev calls DOEOutMon with only the six-argument base list.
      Case 3

        ' sindex is the 26th argument and arrives as a String, the type output_m declares for it.
        ' The value is forwarded exactly as received, with no parsing or validation here.
        Call OutPut3.DOEMonSave(monsavename, _
                                drynr, _
                                stramonindex, _
                                tempindex, _
                                sname, _
                                NStatghFlag, _
                                NStatTaFlag, _
                                NStatTdFlag, _
                                NStatRRFlag, _
                                NStatFFFlag, _
                                NStatSdFlag, _
                                NStatRdFlag, _
                                flneigdeg, _
                                flazideg, _
                                nr_cold_days, _
                                nr_hot_days, _
                                phpp_means_hot, _
                                phpp_means_cold, _
                                Prn_Strahlungsregion, _
                                ta_extra, _
                                gh_extra, _
                                randomseed, _
                                phpp_runs, _
                                imp_gh, _
                                UseImportedTemperature, _
                                sindex, _
                                bn_quality, _
                                gh_quality_Ip, _
                                gh_qualityM, _
                                gh_variability, _
                                gk_quality, _
                                tt_quality_Ip, _
                                gh_trendM, _
                                shf, _
                                shhf, _
                                shhif, _
                                ghmaxf, _
                                fix_albedo, _
                                formattyp, _
                                styp, _
                                period_adaption, _
                                period_adaptionR, _
                                gen_variante, _
                                tempvariante, _
                                diffuse_model)

      ' Code 4 goes to SunOutMon in output_prev and to SunOutput in output_h. The hourly writer
      ' gets only savename and shf.
      Case 4

        ' The seven NStat flags fill positions 6 to 12 in the order gh, Ta, Td, RR, FF, Sd, Rd.
        ' All of them are Short, so the compiler cannot catch a reordering mistake among them.
        Call OutPut3.SunMonSave(monsavename, _
                                drynr, _
                                stramonindex, _
                                tempindex, _
                                sname, _
                                NStatghFlag, _
                                NStatTaFlag, _
                                NStatTdFlag, _
                                NStatRRFlag, _
                                NStatFFFlag, _
                                NStatSdFlag, _
                                NStatRdFlag, _
                                flneigdeg, _
                                flazideg, _
                                nr_cold_days, _
                                nr_hot_days, _
                                phpp_means_hot, _
                                phpp_means_cold, _
                                Prn_Strahlungsregion, _
                                ta_extra, _
                                gh_extra, _
                                randomseed, _
                                phpp_runs, _
                                imp_gh, _
                                UseImportedTemperature, _
                                sindex, _
                                bn_quality, _
                                gh_quality_Ip, _
                                gh_qualityM, _
                                gh_variability, _
                                gk_quality, _
                                tt_quality_Ip, _
                                gh_trendM, _
                                shf, _
                                shhf, _
                                shhif, _
                                ghmaxf, _
                                fix_albedo, _
                                formattyp, _
                                styp, _
                                period_adaption, _
                                period_adaptionR, _
                                gen_variante, _
                                tempvariante, _
                                diffuse_model)

      ' Code 5 has extra arguments in all three dispatchers: useranz, paramx and WindIndex here,
      ' druckindex and windindex in output_prev, and chkKopfzeilen in output_h. A change to the
      ' user format usually touches all three call sites.
      Case 5

        ' Code 5 appends useranz, paramx and WindIndex after the common 45 arguments. In
        ' output_prev and output_h it is also the branch that takes the most extra arguments.
        Call OutPut3.UserMonSave(monsavename, _
                                 drynr, _
                                 stramonindex, _
                                 tempindex, _
                                 sname, _
                                 NStatghFlag, _
                                 NStatTaFlag, _
                                 NStatTdFlag, _
                                 NStatRRFlag, _
                                 NStatFFFlag, _
                                 NStatSdFlag, _
                                 NStatRdFlag, _
                                 flneigdeg, _
                                 flazideg, _
                                 nr_cold_days, _
                                 nr_hot_days, _
                                 phpp_means_hot, _
                                 phpp_means_cold, _
                                 Prn_Strahlungsregion, _
                                 ta_extra, _
                                 gh_extra, _
                                 randomseed, _
                                 phpp_runs, _
                                 imp_gh, _
                                 UseImportedTemperature, _
                                 sindex, _
                                 bn_quality, _
                                 gh_quality_Ip, _
                                 gh_qualityM, _
                                 gh_variability, _
                                 gk_quality, _
                                 tt_quality_Ip, _
                                 gh_trendM, _
                                 shf, _
                                 shhf, _
                                 shhif, _
                                 ghmaxf, _
                                 fix_albedo, _
                                 formattyp, _
                                 styp, _
                                 period_adaption, _
                                 period_adaptionR, _
                                 gen_variante, _
                                 tempvariante, _
                                 diffuse_model, _
                                 useranz, _
                                 paramx, _
                                 WindIndex)

      ' Code 6 uses MatchOutMon with the base six arguments in output_prev. In output_h it uses
      ' MatchOutput with savename and shf.
      Case 6

        ' The seven quality values, bn_quality through gh_trendM, are Singles in positions 27 to
        ' 33. They are passed straight from output_m's own parameters, and output_h has no
        ' parameters for them.
        Call OutPut3.MatchMonSave(monsavename, _
                                  drynr, _
                                  stramonindex, _
                                  tempindex, _
                                  sname, _
                                  NStatghFlag, _
                                  NStatTaFlag, _
                                  NStatTdFlag, _
                                  NStatRRFlag, _
                                  NStatFFFlag, _
                                  NStatSdFlag, _
                                  NStatRdFlag, _
                                  flneigdeg, _
                                  flazideg, _
                                  nr_cold_days, _
                                  nr_hot_days, _
                                  phpp_means_hot, _
                                  phpp_means_cold, _
                                  Prn_Strahlungsregion, _
                                  ta_extra, _
                                  gh_extra, _
                                  randomseed, _
                                  phpp_runs, _
                                  imp_gh, _
                                  UseImportedTemperature, _
                                  sindex, _
                                  bn_quality, _
                                  gh_quality_Ip, _
                                  gh_qualityM, _
                                  gh_variability, _
                                  gk_quality, _
                                  tt_quality_Ip, _
                                  gh_trendM, _
                                  shf, _
                                  shhf, _
                                  shhif, _
                                  ghmaxf, _
                                  fix_albedo, _
                                  formattyp, _
                                  styp, _
                                  period_adaption, _
                                  period_adaptionR, _
                                  gen_variante, _
                                  tempvariante, _
                                  diffuse_model)

      ' Code 7's hourly writer is the only one in output_h that receives drynr and shfgt5. Here it
      ' gets the common list only, without shfgt5.
      Case 7
        ' drynr, the second argument, is the only Long in the common list. CHBasOutMon in
        ' output_prev receives it as well, in last position after styp.
        Call OutPut3.CHBasMonSave(monsavename, _
                                  drynr, _
                                  stramonindex, _
                                  tempindex, _
                                  sname, _
                                  NStatghFlag, _
                                  NStatTaFlag, _
                                  NStatTdFlag, _
                                  NStatRRFlag, _
                                  NStatFFFlag, _
                                  NStatSdFlag, _
                                  NStatRdFlag, _
                                  flneigdeg, _
                                  flazideg, _
                                  nr_cold_days, _
                                  nr_hot_days, _
                                  phpp_means_hot, _
                                  phpp_means_cold, _
                                  Prn_Strahlungsregion, _
                                  ta_extra, _
                                  gh_extra, _
                                  randomseed, _
                                  phpp_runs, _
                                  imp_gh, _
                                  UseImportedTemperature, _
                                  sindex, _
                                  bn_quality, _
                                  gh_quality_Ip, _
                                  gh_qualityM, _
                                  gh_variability, _
                                  gk_quality, _
                                  tt_quality_Ip, _
                                  gh_trendM, _
                                  shf, _
                                  shhf, _
                                  shhif, _
                                  ghmaxf, _
                                  fix_albedo, _
                                  formattyp, _
                                  styp, _
                                  period_adaption, _
                                  period_adaptionR, _
                                  gen_variante, _
                                  tempvariante, _
                                  diffuse_model)

      ' Code 8 routes to PvsystOutMon in output_prev. In output_h it routes to PVSYSTOutput, the
      ' first branch there to use the nine-argument hourly list.
      Case 8
        ' The four Booleans shf, shhf, shhif and ghmaxf sit at positions 34 to 37. output_prev
        ' passes the same four, in the same order, to every OutMon routine it calls.
        Call OutPut3.PvSystMonSave(monsavename, _
                                   drynr, _
                                   stramonindex, _
                                   tempindex, _
                                   sname, _
                                   NStatghFlag, _
                                   NStatTaFlag, _
                                   NStatTdFlag, _
                                   NStatRRFlag, _
                                   NStatFFFlag, _
                                   NStatSdFlag, _
                                   NStatRdFlag, _
                                   flneigdeg, _
                                   flazideg, _
                                   nr_cold_days, _
                                   nr_hot_days, _
                                   phpp_means_hot, _
                                   phpp_means_cold, _
                                   Prn_Strahlungsregion, _
                                   ta_extra, _
                                   gh_extra, _
                                   randomseed, _
                                   phpp_runs, _
                                   imp_gh, _
                                   UseImportedTemperature, _
                                   sindex, _
                                   bn_quality, _
                                   gh_quality_Ip, _
                                   gh_qualityM, _
                                   gh_variability, _
                                   gk_quality, _
                                   tt_quality_Ip, _
                                   gh_trendM, _
                                   shf, _
                                   shhf, _
                                   shhif, _
                                   ghmaxf, _
                                   fix_albedo, _
                                   formattyp, _
                                   styp, _
                                   period_adaption, _
                                   period_adaptionR, _
                                   gen_variante, _
                                   tempvariante, _
                                   diffuse_model)

      ' Code 9 goes to TRNSYSOutmon in output_prev and to TRNSYSOutput in output_h. Both of those
      ' take much shorter lists than this writer.
      Case 9
        ' formattyp is the 39th argument. Because only this Case leads here, it always holds 9
        ' when TRNSYSMonSave runs.
        Call OutPut3.TRNSYSMonSave(monsavename, _
                                   drynr, _
                                   stramonindex, _
                                   tempindex, _
                                   sname, _
                                   NStatghFlag, _
                                   NStatTaFlag, _
                                   NStatTdFlag, _
                                   NStatRRFlag, _
                                   NStatFFFlag, _
                                   NStatSdFlag, _
                                   NStatRdFlag, _
                                   flneigdeg, _
                                   flazideg, _
                                   nr_cold_days, _
                                   nr_hot_days, _
                                   phpp_means_hot, _
                                   phpp_means_cold, _
                                   Prn_Strahlungsregion, _
                                   ta_extra, _
                                   gh_extra, _
                                   randomseed, _
                                   phpp_runs, _
                                   imp_gh, _
                                   UseImportedTemperature, _
                                   sindex, _
                                   bn_quality, _
                                   gh_quality_Ip, _
                                   gh_qualityM, _
                                   gh_variability, _
                                   gk_quality, _
                                   tt_quality_Ip, _
                                   gh_trendM, _
                                   shf, _
                                   shhf, _
                                   shhif, _
                                   ghmaxf, _
                                   fix_albedo, _
                                   formattyp, _
                                   styp, _
                                   period_adaption, _
                                   period_adaptionR, _
                                   gen_variante, _
                                   tempvariante, _
                                   diffuse_model)

      ' Code 10 reaches LESOOutMon in output_prev. That routine receives skuerzel and taminsia
      ' too, but not mnreg, because output_prev has no such parameter.
      Case 10
        ' Codes 10 and 11 append mnreg, lokal, skuerzel, taminsia, snmax and snowdaysmorning, in
        ' that order. Neither code has a Case in output_h, so only output_m and output_prev
        ' handle them.
        Call OutPut3.LESOMonsave(monsavename, _
                                 drynr, _
                                 stramonindex, _
                                 tempindex, _
                                 sname, _
                                 NStatghFlag, _
                                 NStatTaFlag, _
                                 NStatTdFlag, _
                                 NStatRRFlag, _
                                 NStatFFFlag, _
                                 NStatSdFlag, _
                                 NStatRdFlag, _
                                 flneigdeg, _
                                 flazideg, _
                                 nr_cold_days, _
                                 nr_hot_days, _
                                 phpp_means_hot, _
                                 phpp_means_cold, _
                                 Prn_Strahlungsregion, _
                                 ta_extra, _
                                 gh_extra, _
                                 randomseed, _
                                 phpp_runs, _
                                 imp_gh, _
                                 UseImportedTemperature, _
                                 sindex, _
                                 bn_quality, _
                                 gh_quality_Ip, _
                                 gh_qualityM, _
                                 gh_variability, _
                                 gk_quality, _
                                 tt_quality_Ip, _
                                 gh_trendM, _
                                 shf, _
                                 shhf, _
                                 shhif, _
                                 ghmaxf, _
                                 fix_albedo, _
                                 formattyp, _
                                 styp, _
                                 period_adaption, _
                                 period_adaptionR, _
                                 gen_variante, _
                                 tempvariante, _
                                 diffuse_model, _
                                 mnreg, _
                                 lokal, _
                                 skuerzel, _
                                 taminsia, _
                                 snmax, _
                                 snowdaysmorning)

      ' mnreg is a parameter of output_m only. Codes 10 and 11 are the only branches that pass it
      ' anywhere in this module.
      Case 11
        ' The trailing six arguments match code 10 exactly. If either writer's signature
        ' changes, keep the two lists in step.
        Call OutPut3.sia380_monsave(monsavename, _
                                    drynr, _
                                    stramonindex, _
                                    tempindex, _
                                    sname, _
                                    NStatghFlag, _
                                    NStatTaFlag, _
                                    NStatTdFlag, _
                                    NStatRRFlag, _
                                    NStatFFFlag, _
                                    NStatSdFlag, _
                                    NStatRdFlag, _
                                    flneigdeg, _
                                    flazideg, _
                                    nr_cold_days, _
                                    nr_hot_days, _
                                    phpp_means_hot, _
                                    phpp_means_cold, _
                                    Prn_Strahlungsregion, _
                                    ta_extra, _
                                    gh_extra, _
                                    randomseed, _
                                    phpp_runs, _
                                    imp_gh, _
                                    UseImportedTemperature, _
                                    sindex, _
                                    bn_quality, _
                                    gh_quality_Ip, _
                                    gh_qualityM, _
                                    gh_variability, _
                                    gk_quality, _
                                    tt_quality_Ip, _
                                    gh_trendM, _
                                    shf, _
                                    shhf, _
                                    shhif, _
                                    ghmaxf, _
                                    fix_albedo, _
                                    formattyp, _
                                    styp, _
                                    period_adaption, _
                                    period_adaptionR, _
                                    gen_variante, _
                                    tempvariante, _
                                    diffuse_model, _
                                    mnreg, _
                                    lokal, _
                                    skuerzel, _
                                    taminsia, _
                                    snmax, _
                                    snowdaysmorning)

      ' Code 12 uses TMY2OutMon in output_prev and TMY2Output in output_h. TMY2Output is one of
      ' five hourly writers that also get STyp, SIndex and SKuerzel.
      Case 12
        ' styp, at position 40, is followed by five Shorts: period_adaption, period_adaptionR,
        ' gen_variante, tempvariante and diffuse_model. output_h forwards those five only to
        ' CCM_Output.
        Call OutPut3.TMY2MonSave(monsavename, _
                                 drynr, _
                                 stramonindex, _
                                 tempindex, _
                                 sname, _
                                 NStatghFlag, _
                                 NStatTaFlag, _
                                 NStatTdFlag, _
                                 NStatRRFlag, _
                                 NStatFFFlag, _
                                 NStatSdFlag, _
                                 NStatRdFlag, _
                                 flneigdeg, _
                                 flazideg, _
                                 nr_cold_days, _
                                 nr_hot_days, _
                                 phpp_means_hot, _
                                 phpp_means_cold, _
                                 Prn_Strahlungsregion, _
                                 ta_extra, _
                                 gh_extra, _
                                 randomseed, _
                                 phpp_runs, _
                                 imp_gh, _
                                 UseImportedTemperature, _
                                 sindex, _
                                 bn_quality, _
                                 gh_quality_Ip, _
                                 gh_qualityM, _
                                 gh_variability, _
                                 gk_quality, _
                                 tt_quality_Ip, _
                                 gh_trendM, _
                                 shf, _
                                 shhf, _
                                 shhif, _
                                 ghmaxf, _
                                 fix_albedo, _
                                 formattyp, _
                                 styp, _
                                 period_adaption, _
                                 period_adaptionR, _
                                 gen_variante, _
                                 tempvariante, _
                                 diffuse_model)

      ' Code 13 maps to TRYOutMon in output_prev. In output_h it maps to TRYOutput, which takes
      ' savename, shf and sname.
      Case 13

        ' ta_extra and gh_extra, at positions 20 and 21, come from output_m's parameters. output_h
        ' receives values with the same names and forwards them only for code 34.
        Call OutPut3.TRYMonsave(monsavename, _
                                drynr, _
                                stramonindex, _
                                tempindex, _
                                sname, _
                                NStatghFlag, _
                                NStatTaFlag, _
                                NStatTdFlag, _
                                NStatRRFlag, _
                                NStatFFFlag, _
                                NStatSdFlag, _
                                NStatRdFlag, _
                                flneigdeg, _
                                flazideg, _
                                nr_cold_days, _
                                nr_hot_days, _
                                phpp_means_hot, _
                                phpp_means_cold, _
                                Prn_Strahlungsregion, _
                                ta_extra, _
                                gh_extra, _
                                randomseed, _
                                phpp_runs, _
                                imp_gh, _
                                UseImportedTemperature, _
                                sindex, _
                                bn_quality, _
                                gh_quality_Ip, _
                                gh_qualityM, _
                                gh_variability, _
                                gk_quality, _
                                tt_quality_Ip, _
                                gh_trendM, _
                                shf, _
                                shhf, _
                                shhif, _
                                ghmaxf, _
                                fix_albedo, _
                                formattyp, _
                                styp, _
                                period_adaption, _
                                period_adaptionR, _
                                gen_variante, _
                                tempvariante, _
                                diffuse_model)


      ' StOpMonsave receives the plain common list. Anything specific to this format has to come
      ' from those 45 values or from shared state.
      Case 14
        ' Code 14 has no Case in output_h. Only the monthly writer and the output_prev routine
        ' are reached for it.
        Call OutPut3.StOpMonsave(monsavename, _
                                 drynr, _
                                 stramonindex, _
                                 tempindex, _
                                 sname, _
                                 NStatghFlag, _
                                 NStatTaFlag, _
                                 NStatTdFlag, _
                                 NStatRRFlag, _
                                 NStatFFFlag, _
                                 NStatSdFlag, _
                                 NStatRdFlag, _
                                 flneigdeg, _
                                 flazideg, _
                                 nr_cold_days, _
                                 nr_hot_days, _
                                 phpp_means_hot, _
                                 phpp_means_cold, _
                                 Prn_Strahlungsregion, _
                                 ta_extra, _
                                 gh_extra, _
                                 randomseed, _
                                 phpp_runs, _
                                 imp_gh, _
                                 UseImportedTemperature, _
                                 sindex, _
                                 bn_quality, _
                                 gh_quality_Ip, _
                                 gh_qualityM, _
                                 gh_variability, _
                                 gk_quality, _
                                 tt_quality_Ip, _
                                 gh_trendM, _
                                 shf, _
                                 shhf, _
                                 shhif, _
                                 ghmaxf, _
                                 fix_albedo, _
                                 formattyp, _
                                 styp, _
                                 period_adaption, _
                                 period_adaptionR, _
                                 gen_variante, _
                                 tempvariante, _
                                 diffuse_model)

      ' Code 15 maps to TPVSolOutMon in output_prev and to TPVSolOutput in output_h, which uses
      ' the nine-argument hourly list.
      Case 15

        ' randomseed and phpp_runs, at positions 22 and 23, are forwarded unchanged. output_m
        ' itself neither seeds anything nor repeats any step with them.
        Call OutPut3.TPVSolMonSave(monsavename, _
                                   drynr, _
                                   stramonindex, _
                                   tempindex, _
                                   sname, _
                                   NStatghFlag, _
                                   NStatTaFlag, _
                                   NStatTdFlag, _
                                   NStatRRFlag, _
                                   NStatFFFlag, _
                                   NStatSdFlag, _
                                   NStatRdFlag, _
                                   flneigdeg, _
                                   flazideg, _
                                   nr_cold_days, _
                                   nr_hot_days, _
                                   phpp_means_hot, _
                                   phpp_means_cold, _
                                   Prn_Strahlungsregion, _
                                   ta_extra, _
                                   gh_extra, _
                                   randomseed, _
                                   phpp_runs, _
                                   imp_gh, _
                                   UseImportedTemperature, _
                                   sindex, _
                                   bn_quality, _
                                   gh_quality_Ip, _
                                   gh_qualityM, _
                                   gh_variability, _
                                   gk_quality, _
                                   tt_quality_Ip, _
                                   gh_trendM, _
                                   shf, _
                                   shhf, _
                                   shhif, _
                                   ghmaxf, _
                                   fix_albedo, _
                                   formattyp, _
                                   styp, _
                                   period_adaption, _
                                   period_adaptionR, _
                                   gen_variante, _
                                   tempvariante, _
                                   diffuse_model)
      ' Code 16 maps to PolySOutMon in output_prev and to PolySOutput in output_h.
      Case 16
        ' imp_gh, the 24th argument, comes from the caller, while the argument right after it
        ' comes from shared state. The two look alike in this list but have different sources.
        Call OutPut3.PolySMonSave(monsavename, _
                                  drynr, _
                                  stramonindex, _
                                  tempindex, _
                                  sname, _
                                  NStatghFlag, _
                                  NStatTaFlag, _
                                  NStatTdFlag, _
                                  NStatRRFlag, _
                                  NStatFFFlag, _
                                  NStatSdFlag, _
                                  NStatRdFlag, _
                                  flneigdeg, _
                                  flazideg, _
                                  nr_cold_days, _
                                  nr_hot_days, _
                                  phpp_means_hot, _
                                  phpp_means_cold, _
                                  Prn_Strahlungsregion, _
                                  ta_extra, _
                                  gh_extra, _
                                  randomseed, _
                                  phpp_runs, _
                                  imp_gh, _
                                  UseImportedTemperature, _
                                  sindex, _
                                  bn_quality, _
                                  gh_quality_Ip, _
                                  gh_qualityM, _
                                  gh_variability, _
                                  gk_quality, _
                                  tt_quality_Ip, _
                                  gh_trendM, _
                                  shf, _
                                  shhf, _
                                  shhif, _
                                  ghmaxf, _
                                  fix_albedo, _
                                  formattyp, _
                                  styp, _
                                  period_adaption, _
                                  period_adaptionR, _
                                  gen_variante, _
                                  tempvariante, _
                                  diffuse_model)

      ' Code 17 maps to SpectralOutMon in output_prev and to Spectraloutput in output_h.
      Case 17
        ' flneigdeg and flazideg are Short here, at positions 13 and 14. output_h declares them as
        ' Single, so a fractional angle such as 30.5 can reach an hourly writer but not this one.
        Call OutPut3.SpectralMonsave(monsavename, _
                                     drynr, _
                                     stramonindex, _
                                     tempindex, _
                                     sname, _
                                     NStatghFlag, _
                                     NStatTaFlag, _
                                     NStatTdFlag, _
                                     NStatRRFlag, _
                                     NStatFFFlag, _
                                     NStatSdFlag, _
                                     NStatRdFlag, _
                                     flneigdeg, _
                                     flazideg, _
                                     nr_cold_days, _
                                     nr_hot_days, _
                                     phpp_means_hot, _
                                     phpp_means_cold, _
                                     Prn_Strahlungsregion, _
                                     ta_extra, _
                                     gh_extra, _
                                     randomseed, _
                                     phpp_runs, _
                                     imp_gh, _
                                     UseImportedTemperature, _
                                     sindex, _
                                     bn_quality, _
                                     gh_quality_Ip, _
                                     gh_qualityM, _
                                     gh_variability, _
                                     gk_quality, _
                                     tt_quality_Ip, _
                                     gh_trendM, _
                                     shf, _
                                     shhf, _
                                     shhif, _
                                     ghmaxf, _
                                     fix_albedo, _
                                     formattyp, _
                                     styp, _
                                     period_adaption, _
                                     period_adaptionR, _
                                     gen_variante, _
                                     tempvariante, _
                                     diffuse_model)


      ' Code 18 maps to MatrixOutMon in output_prev and to Matrixoutput in output_h. The
      ' output_prev routine takes the same extras as code 17.
      Case 18
        ' phpp_means_hot and phpp_means_cold occupy positions 17 and 18. phpp_means_hot is also
        ' the last argument of the short phppMonSave3l call for codes 24, 36 and 97.
        Call OutPut3.MatrixMonsave(monsavename, _
                                   drynr, _
                                   stramonindex, _
                                   tempindex, _
                                   sname, _
                                   NStatghFlag, _
                                   NStatTaFlag, _
                                   NStatTdFlag, _
                                   NStatRRFlag, _
                                   NStatFFFlag, _
                                   NStatSdFlag, _
                                   NStatRdFlag, _
                                   flneigdeg, _
                                   flazideg, _
                                   nr_cold_days, _
                                   nr_hot_days, _
                                   phpp_means_hot, _
                                   phpp_means_cold, _
                                   Prn_Strahlungsregion, _
                                   ta_extra, _
                                   gh_extra, _
                                   randomseed, _
                                   phpp_runs, _
                                   imp_gh, _
                                   UseImportedTemperature, _
                                   sindex, _
                                   bn_quality, _
                                   gh_quality_Ip, _
                                   gh_qualityM, _
                                   gh_variability, _
                                   gk_quality, _
                                   tt_quality_Ip, _
                                   gh_trendM, _
                                   shf, _
                                   shhf, _
                                   shhif, _
                                   ghmaxf, _
                                   fix_albedo, _
                                   formattyp, _
                                   styp, _
                                   period_adaption, _
                                   period_adaptionR, _
                                   gen_variante, _
                                   tempvariante, _
                                   diffuse_model)


      ' Code 19 maps to PvsOutMon in output_prev and to PVSOutput in output_h, each with its
      ' format's base argument list.
      Case 19
        ' gh_trendM, at position 33, is the last Single before the four Booleans. The grouping of
        ' Shorts, Singles and Booleans is identical in every 45-argument call in this routine.
        Call OutPut3.PvsMonSave(monsavename, _
                                drynr, _
                                stramonindex, _
                                tempindex, _
                                sname, _
                                NStatghFlag, _
                                NStatTaFlag, _
                                NStatTdFlag, _
                                NStatRRFlag, _
                                NStatFFFlag, _
                                NStatSdFlag, _
                                NStatRdFlag, _
                                flneigdeg, _
                                flazideg, _
                                nr_cold_days, _
                                nr_hot_days, _
                                phpp_means_hot, _
                                phpp_means_cold, _
                                Prn_Strahlungsregion, _
                                ta_extra, _
                                gh_extra, _
                                randomseed, _
                                phpp_runs, _
                                imp_gh, _
                                UseImportedTemperature, _
                                sindex, _
                                bn_quality, _
                                gh_quality_Ip, _
                                gh_qualityM, _
                                gh_variability, _
                                gk_quality, _
                                tt_quality_Ip, _
                                gh_trendM, _
                                shf, _
                                shhf, _
                                shhif, _
                                ghmaxf, _
                                fix_albedo, _
                                formattyp, _
                                styp, _
                                period_adaption, _
                                period_adaptionR, _
                                gen_variante, _
                                tempvariante, _
                                diffuse_model)

      ' Code 21 follows 19 directly because none of the three dispatchers has a Case for 20. A
      ' request for code 20 writes nothing anywhere.
      Case 21
        ' HumidMonSave gets the same values as every other common-list writer. The only argument
        ' that differs from Case to Case is formattyp, which holds 21 here.
        Call OutPut3.HumidMonSave(monsavename, _
                                  drynr, _
                                  stramonindex, _
                                  tempindex, _
                                  sname, _
                                  NStatghFlag, _
                                  NStatTaFlag, _
                                  NStatTdFlag, _
                                  NStatRRFlag, _
                                  NStatFFFlag, _
                                  NStatSdFlag, _
                                  NStatRdFlag, _
                                  flneigdeg, _
                                  flazideg, _
                                  nr_cold_days, _
                                  nr_hot_days, _
                                  phpp_means_hot, _
                                  phpp_means_cold, _
                                  Prn_Strahlungsregion, _
                                  ta_extra, _
                                  gh_extra, _
                                  randomseed, _
                                  phpp_runs, _
                                  imp_gh, _
                                  UseImportedTemperature, _
                                  sindex, _
                                  bn_quality, _
                                  gh_quality_Ip, _
                                  gh_qualityM, _
                                  gh_variability, _
                                  gk_quality, _
                                  tt_quality_Ip, _
                                  gh_trendM, _
                                  shf, _
                                  shhf, _
                                  shhif, _
                                  ghmaxf, _
                                  fix_albedo, _
                                  formattyp, _
                                  styp, _
                                  period_adaption, _
                                  period_adaptionR, _
                                  gen_variante, _
                                  tempvariante, _
                                  diffuse_model)

      ' Code 22 maps to ESPOutMon in output_prev. In output_h it maps to ESPOutput, which adds
      ' STyp, SIndex and SKuerzel to the hourly list.
      Case 22
        ' gk_quality and tt_quality_Ip, at positions 31 and 32, are adjacent Singles. Swapping
        ' them would compile and would exchange the two values ESPMonSave sees.
        Call OutPut3.ESPMonSave(monsavename, _
                                drynr, _
                                stramonindex, _
                                tempindex, _
                                sname, _
                                NStatghFlag, _
                                NStatTaFlag, _
                                NStatTdFlag, _
                                NStatRRFlag, _
                                NStatFFFlag, _
                                NStatSdFlag, _
                                NStatRdFlag, _
                                flneigdeg, _
                                flazideg, _
                                nr_cold_days, _
                                nr_hot_days, _
                                phpp_means_hot, _
                                phpp_means_cold, _
                                Prn_Strahlungsregion, _
                                ta_extra, _
                                gh_extra, _
                                randomseed, _
                                phpp_runs, _
                                imp_gh, _
                                UseImportedTemperature, _
                                sindex, _
                                bn_quality, _
                                gh_quality_Ip, _
                                gh_qualityM, _
                                gh_variability, _
                                gk_quality, _
                                tt_quality_Ip, _
                                gh_trendM, _
                                shf, _
                                shhf, _
                                shhif, _
                                ghmaxf, _
                                fix_albedo, _
                                formattyp, _
                                styp, _
                                period_adaption, _
                                period_adaptionR, _
                                gen_variante, _
                                tempvariante, _
                                diffuse_model)

      ' The DYNBIL monthly writer takes 46 arguments, one more than the common list, and tzone is
      ' the only Single appended after diffuse_model.
      Case 23
        ' Only code 23 adds tzone to the common list. The same value is also held in IZZone from
        ' the setup above, and output_prev and output_h pass tzone to their own DYNBIL routines
        ' as well.
        Call OutPut3.DYNBILMonSave(monsavename, _
                                   drynr, _
                                   stramonindex, _
                                   tempindex, _
                                   sname, _
                                   NStatghFlag, _
                                   NStatTaFlag, _
                                   NStatTdFlag, _
                                   NStatRRFlag, _
                                   NStatFFFlag, _
                                   NStatSdFlag, _
                                   NStatRdFlag, _
                                   flneigdeg, _
                                   flazideg, _
                                   nr_cold_days, _
                                   nr_hot_days, _
                                   phpp_means_hot, _
                                   phpp_means_cold, _
                                   Prn_Strahlungsregion, _
                                   ta_extra, _
                                   gh_extra, _
                                   randomseed, _
                                   phpp_runs, _
                                   imp_gh, _
                                   UseImportedTemperature, _
                                   sindex, _
                                   bn_quality, _
                                   gh_quality_Ip, _
                                   gh_qualityM, _
                                   gh_variability, _
                                   gk_quality, _
                                   tt_quality_Ip, _
                                   gh_trendM, _
                                   shf, _
                                   shhf, _
                                   shhif, _
                                   ghmaxf, _
                                   fix_albedo, _
                                   formattyp, _
                                   styp, _
                                   period_adaption, _
                                   period_adaptionR, _
                                   gen_variante, _
                                   tempvariante, _
                                   diffuse_model, _
                                   tzone)

      ' Three codes share this writer, and its argument list is far shorter than the common one.
      ' hdhcrit_low, hdhcrit_up, Timeperiod_coldest, nighttimecooling_tempmax,
      ' nighttimecooling_humidmax and phpp_type are not parameters of output_m, so they are read
      ' from shared state as it stands at this call. formattyp is passed so the writer can tell
      ' 24, 36 and 97 apart. Code 97 has no Case in output_prev or output_h.
      Case 24, 36, 97
        ' monsavename comes first and phpp_means_hot last. Every value in between is either
        ' formattyp or read from shared state, so the caller must store hdhcrit_low and the other
        ' shared values before output_m runs for codes 24, 36 or 97. Otherwise the writer gets
        ' whatever those values held last.
        Call OutPut3.phppMonSave3l(monsavename, _
                                   hdhcrit_low, _
                                   hdhcrit_up, _
                                   Timeperiod_coldest, _
                                   nighttimecooling_tempmax, _
                                   nighttimecooling_humidmax, _
                                   formattyp, _
                                   phpp_type, _
                                   phpp_means_hot)

      ' Code 26 follows 24 because none of the dispatchers has a Case for 25. Code 26 maps to
      ' solar_ripp_outmon in output_prev and solar_ripp_output in output_h.
      Case 26
        ' monsavename is the first argument here, as in every monthly writer. output_prev places
        ' it after the four flags instead, sixth in the base list and later in the longer ones.
        Call OutPut3.solar_ripp_monsave(monsavename, _
                                        drynr, _
                                        stramonindex, _
                                        tempindex, _
                                        sname, _
                                        NStatghFlag, _
                                        NStatTaFlag, _
                                        NStatTdFlag, _
                                        NStatRRFlag, _
                                        NStatFFFlag, _
                                        NStatSdFlag, _
                                        NStatRdFlag, _
                                        flneigdeg, _
                                        flazideg, _
                                        nr_cold_days, _
                                        nr_hot_days, _
                                        phpp_means_hot, _
                                        phpp_means_cold, _
                                        Prn_Strahlungsregion, _
                                        ta_extra, _
                                        gh_extra, _
                                        randomseed, _
                                        phpp_runs, _
                                        imp_gh, _
                                        UseImportedTemperature, _
                                        sindex, _
                                        bn_quality, _
                                        gh_quality_Ip, _
                                        gh_qualityM, _
                                        gh_variability, _
                                        gk_quality, _
                                        tt_quality_Ip, _
                                        gh_trendM, _
                                        shf, _
                                        shhf, _
                                        shhif, _
                                        ghmaxf, _
                                        fix_albedo, _
                                        formattyp, _
                                        styp, _
                                        period_adaption, _
                                        period_adaptionR, _
                                        gen_variante, _
                                        tempvariante, _
                                        diffuse_model)

      ' Code 27 maps to PleiCom_outmon, which adds styp and drynr, and to PleiComOutput, which
      ' adds windindex.
      Case 27
        ' Nothing is appended for code 27 here. WindIndex reaches only the code 5 and code 37
        ' monthly writers.
        Call OutPut3.PleiCom_monsave(monsavename, _
                                     drynr, _
                                     stramonindex, _
                                     tempindex, _
                                     sname, _
                                     NStatghFlag, _
                                     NStatTaFlag, _
                                     NStatTdFlag, _
                                     NStatRRFlag, _
                                     NStatFFFlag, _
                                     NStatSdFlag, _
                                     NStatRdFlag, _
                                     flneigdeg, _
                                     flazideg, _
                                     nr_cold_days, _
                                     nr_hot_days, _
                                     phpp_means_hot, _
                                     phpp_means_cold, _
                                     Prn_Strahlungsregion, _
                                     ta_extra, _
                                     gh_extra, _
                                     randomseed, _
                                     phpp_runs, _
                                     imp_gh, _
                                     UseImportedTemperature, _
                                     sindex, _
                                     bn_quality, _
                                     gh_quality_Ip, _
                                     gh_qualityM, _
                                     gh_variability, _
                                     gk_quality, _
                                     tt_quality_Ip, _
                                     gh_trendM, _
                                     shf, _
                                     shhf, _
                                     shhif, _
                                     ghmaxf, _
                                     fix_albedo, _
                                     formattyp, _
                                     styp, _
                                     period_adaption, _
                                     period_adaptionR, _
                                     gen_variante, _
                                     tempvariante, _
                                     diffuse_model)

      ' GalneLio_MonSave takes the common list with nothing appended, the same shape as most
      ' monthly writers.
      Case 28
        ' Code 28 has no Case in output_h. output_galnelio further down is the routine that
        ' calls GalneLio_Output.
        Call OutPut3.GalneLio_MonSave(monsavename, _
                                           drynr, _
                                           stramonindex, _
                                           tempindex, _
                                           sname, _
                                           NStatghFlag, _
                                           NStatTaFlag, _
                                           NStatTdFlag, _
                                           NStatRRFlag, _
                                           NStatFFFlag, _
                                           NStatSdFlag, _
                                           NStatRdFlag, _
                                           flneigdeg, _
                                           flazideg, _
                                           nr_cold_days, _
                                           nr_hot_days, _
                                           phpp_means_hot, _
                                           phpp_means_cold, _
                                           Prn_Strahlungsregion, _
                                           ta_extra, _
                                           gh_extra, _
                                           randomseed, _
                                           phpp_runs, _
                                           imp_gh, _
                                           UseImportedTemperature, _
                                           sindex, _
                                           bn_quality, _
                                           gh_quality_Ip, _
                                           gh_qualityM, _
                                           gh_variability, _
                                           gk_quality, _
                                           tt_quality_Ip, _
                                           gh_trendM, _
                                           shf, _
                                           shhf, _
                                           shhif, _
                                           ghmaxf, _
                                           fix_albedo, _
                                           formattyp, _
                                           styp, _
                                           period_adaption, _
                                           period_adaptionR, _
                                           gen_variante, _
                                           tempvariante, _
                                           diffuse_model)

      ' Code 29 maps to sia2028_outmon in output_prev and to sia2028_Output in output_h, the
      ' latter with the STyp, SIndex and SKuerzel extension.
      Case 29
        ' stramonindex and tempindex, at positions 3 and 4, are adjacent Shorts. output_prev
        ' passes stramonindex to every routine but tempindex only to some.
        Call OutPut3.sia2028_monsave(monsavename, _
                                     drynr, _
                                     stramonindex, _
                                     tempindex, _
                                     sname, _
                                     NStatghFlag, _
                                     NStatTaFlag, _
                                     NStatTdFlag, _
                                     NStatRRFlag, _
                                     NStatFFFlag, _
                                     NStatSdFlag, _
                                     NStatRdFlag, _
                                     flneigdeg, _
                                     flazideg, _
                                     nr_cold_days, _
                                     nr_hot_days, _
                                     phpp_means_hot, _
                                     phpp_means_cold, _
                                     Prn_Strahlungsregion, _
                                     ta_extra, _
                                     gh_extra, _
                                     randomseed, _
                                     phpp_runs, _
                                     imp_gh, _
                                     UseImportedTemperature, _
                                     sindex, _
                                     bn_quality, _
                                     gh_quality_Ip, _
                                     gh_qualityM, _
                                     gh_variability, _
                                     gk_quality, _
                                     tt_quality_Ip, _
                                     gh_trendM, _
                                     shf, _
                                     shhf, _
                                     shhif, _
                                     ghmaxf, _
                                     fix_albedo, _
                                     formattyp, _
                                     styp, _
                                     period_adaption, _
                                     period_adaptionR, _
                                     gen_variante, _
                                     tempvariante, _
                                     diffuse_model)

      ' Code 30 maps to WacOutMon in output_prev and to WACOutput in output_h.
      Case 30
        ' NStatghFlag starts the block of seven flags directly after sname. Only output_m forwards
        ' these flags, and output_h has no parameters for them.
        Call OutPut3.WacMonSave(monsavename, _
                                drynr, _
                                stramonindex, _
                                tempindex, _
                                sname, _
                                NStatghFlag, _
                                NStatTaFlag, _
                                NStatTdFlag, _
                                NStatRRFlag, _
                                NStatFFFlag, _
                                NStatSdFlag, _
                                NStatRdFlag, _
                                flneigdeg, _
                                flazideg, _
                                nr_cold_days, _
                                nr_hot_days, _
                                phpp_means_hot, _
                                phpp_means_cold, _
                                Prn_Strahlungsregion, _
                                ta_extra, _
                                gh_extra, _
                                randomseed, _
                                phpp_runs, _
                                imp_gh, _
                                UseImportedTemperature, _
                                sindex, _
                                bn_quality, _
                                gh_quality_Ip, _
                                gh_qualityM, _
                                gh_variability, _
                                gk_quality, _
                                tt_quality_Ip, _
                                gh_trendM, _
                                shf, _
                                shhf, _
                                shhif, _
                                ghmaxf, _
                                fix_albedo, _
                                formattyp, _
                                styp, _
                                period_adaption, _
                                period_adaptionR, _
                                gen_variante, _
                                tempvariante, _
                                diffuse_model)

      ' Code 31 maps to PHLuft_OutMon in output_prev and to PHLuft_output in output_h, both using
      ' their base lists.
      Case 31
        ' shf, shhf, shhif and ghmaxf go in as received. In output_h only code 5 passes all four,
        ' and every other branch there passes at most shf.
        Call OutPut3.PHLuft_MonSave(monsavename, _
                                    drynr, _
                                    stramonindex, _
                                    tempindex, _
                                    sname, _
                                    NStatghFlag, _
                                    NStatTaFlag, _
                                    NStatTdFlag, _
                                    NStatRRFlag, _
                                    NStatFFFlag, _
                                    NStatSdFlag, _
                                    NStatRdFlag, _
                                    flneigdeg, _
                                    flazideg, _
                                    nr_cold_days, _
                                    nr_hot_days, _
                                    phpp_means_hot, _
                                    phpp_means_cold, _
                                    Prn_Strahlungsregion, _
                                    ta_extra, _
                                    gh_extra, _
                                    randomseed, _
                                    phpp_runs, _
                                    imp_gh, _
                                    UseImportedTemperature, _
                                    sindex, _
                                    bn_quality, _
                                    gh_quality_Ip, _
                                    gh_qualityM, _
                                    gh_variability, _
                                    gk_quality, _
                                    tt_quality_Ip, _
                                    gh_trendM, _
                                    shf, _
                                    shhf, _
                                    shhif, _
                                    ghmaxf, _
                                    fix_albedo, _
                                    formattyp, _
                                    styp, _
                                    period_adaption, _
                                    period_adaptionR, _
                                    gen_variante, _
                                    tempvariante, _
                                    diffuse_model)

      ' Code 32 maps to IDAICE_OutMon in output_prev and to IDAICE_output in output_h.
      Case 32
        ' bn_quality, at position 27, follows sindex directly. The quality Singles appear only in
        ' monthly writer lists in this module.
        Call OutPut3.IDAICE_MonSave(monsavename, _
                                    drynr, _
                                    stramonindex, _
                                    tempindex, _
                                    sname, _
                                    NStatghFlag, _
                                    NStatTaFlag, _
                                    NStatTdFlag, _
                                    NStatRRFlag, _
                                    NStatFFFlag, _
                                    NStatSdFlag, _
                                    NStatRdFlag, _
                                    flneigdeg, _
                                    flazideg, _
                                    nr_cold_days, _
                                    nr_hot_days, _
                                    phpp_means_hot, _
                                    phpp_means_cold, _
                                    Prn_Strahlungsregion, _
                                    ta_extra, _
                                    gh_extra, _
                                    randomseed, _
                                    phpp_runs, _
                                    imp_gh, _
                                    UseImportedTemperature, _
                                    sindex, _
                                    bn_quality, _
                                    gh_quality_Ip, _
                                    gh_qualityM, _
                                    gh_variability, _
                                    gk_quality, _
                                    tt_quality_Ip, _
                                    gh_trendM, _
                                    shf, _
                                    shhf, _
                                    shhif, _
                                    ghmaxf, _
                                    fix_albedo, _
                                    formattyp, _
                                    styp, _
                                    period_adaption, _
                                    period_adaptionR, _
                                    gen_variante, _
                                    tempvariante, _
                                    diffuse_model)

      ' Code 33 maps to TMY3OutMon in output_prev and to TMY3Output in output_h. The hourly writer
      ' shares its argument list with TMY2Output for code 12.
      Case 33
        ' This block matches the one for code 12 argument for argument. Only the target writer and
        ' the formattyp value, 33 against 12, differ.
        Call OutPut3.TMY3MonSave(monsavename, _
                                 drynr, _
                                 stramonindex, _
                                 tempindex, _
                                 sname, _
                                 NStatghFlag, _
                                 NStatTaFlag, _
                                 NStatTdFlag, _
                                 NStatRRFlag, _
                                 NStatFFFlag, _
                                 NStatSdFlag, _
                                 NStatRdFlag, _
                                 flneigdeg, _
                                 flazideg, _
                                 nr_cold_days, _
                                 nr_hot_days, _
                                 phpp_means_hot, _
                                 phpp_means_cold, _
                                 Prn_Strahlungsregion, _
                                 ta_extra, _
                                 gh_extra, _
                                 randomseed, _
                                 phpp_runs, _
                                 imp_gh, _
                                 UseImportedTemperature, _
                                 sindex, _
                                 bn_quality, _
                                 gh_quality_Ip, _
                                 gh_qualityM, _
                                 gh_variability, _
                                 gk_quality, _
                                 tt_quality_Ip, _
                                 gh_trendM, _
                                 shf, _
                                 shhf, _
                                 shhif, _
                                 ghmaxf, _
                                 fix_albedo, _
                                 formattyp, _
                                 styp, _
                                 period_adaption, _
                                 period_adaptionR, _
                                 gen_variante, _
                                 tempvariante, _
                                 diffuse_model)

      ' Code 34 maps to CCM_OutMon in output_prev and to CCM_Output in output_h. CCM_Output is the
      ' only hourly writer that receives the period and variant settings.
      Case 34
        ' period_adaption, period_adaptionR, gen_variante, tempvariante and diffuse_model are the
        ' last five arguments. CCM_Output receives them too, but in a different order, with STyp
        ' placed between period_adaptionR and gen_variante.
        Call OutPut3.CCM_Monsave(monsavename, _
                                 drynr, _
                                 stramonindex, _
                                 tempindex, _
                                 sname, _
                                 NStatghFlag, _
                                 NStatTaFlag, _
                                 NStatTdFlag, _
                                 NStatRRFlag, _
                                 NStatFFFlag, _
                                 NStatSdFlag, _
                                 NStatRdFlag, _
                                 flneigdeg, _
                                 flazideg, _
                                 nr_cold_days, _
                                 nr_hot_days, _
                                 phpp_means_hot, _
                                 phpp_means_cold, _
                                 Prn_Strahlungsregion, _
                                 ta_extra, _
                                 gh_extra, _
                                 randomseed, _
                                 phpp_runs, _
                                 imp_gh, _
                                 UseImportedTemperature, _
                                 sindex, _
                                 bn_quality, _
                                 gh_quality_Ip, _
                                 gh_qualityM, _
                                 gh_variability, _
                                 gk_quality, _
                                 tt_quality_Ip, _
                                 gh_trendM, _
                                 shf, _
                                 shhf, _
                                 shhif, _
                                 ghmaxf, _
                                 fix_albedo, _
                                 formattyp, _
                                 styp, _
                                 period_adaption, _
                                 period_adaptionR, _
                                 gen_variante, _
                                 tempvariante, _
                                 diffuse_model)

      ' Code 35 maps to AlrarioOutMon in output_prev and to Alrariooutput in output_h.
      Case 35
        ' The hourly Alrario writer takes flneigdeg as a Single. Here flneigdeg is the Short at
        ' position 13, so the two writers can receive different precisions of the same angle.
        Call OutPut3.AlrarioMonSave(monsavename, _
                                      drynr, _
                                      stramonindex, _
                                      tempindex, _
                                      sname, _
                                      NStatghFlag, _
                                      NStatTaFlag, _
                                      NStatTdFlag, _
                                      NStatRRFlag, _
                                      NStatFFFlag, _
                                      NStatSdFlag, _
                                      NStatRdFlag, _
                                      flneigdeg, _
                                      flazideg, _
                                      nr_cold_days, _
                                      nr_hot_days, _
                                      phpp_means_hot, _
                                      phpp_means_cold, _
                                      Prn_Strahlungsregion, _
                                      ta_extra, _
                                      gh_extra, _
                                      randomseed, _
                                      phpp_runs, _
                                      imp_gh, _
                                      UseImportedTemperature, _
                                      sindex, _
                                      bn_quality, _
                                      gh_quality_Ip, _
                                      gh_qualityM, _
                                      gh_variability, _
                                      gk_quality, _
                                      tt_quality_Ip, _
                                      gh_trendM, _
                                      shf, _
                                      shhf, _
                                      shhif, _
                                      ghmaxf, _
                                      fix_albedo, _
                                      formattyp, _
                                      styp, _
                                      period_adaption, _
                                      period_adaptionR, _
                                      gen_variante, _
                                      tempvariante, _
                                      diffuse_model)

      ' In output_h, VipEnergyoutput takes only savename and shf, so for code 37 only the monthly
      ' and output_prev paths carry a wind index.
      Case 37
        ' Code 37 appends WindIndex to the common list. Its output_prev routine also receives
        ' windindex.
        Call OutPut3.VipEnergyMonSave(monsavename, _
                                      drynr, _
                                      stramonindex, _
                                      tempindex, _
                                      sname, _
                                      NStatghFlag, _
                                      NStatTaFlag, _
                                      NStatTdFlag, _
                                      NStatRRFlag, _
                                      NStatFFFlag, _
                                      NStatSdFlag, _
                                      NStatRdFlag, _
                                      flneigdeg, _
                                      flazideg, _
                                      nr_cold_days, _
                                      nr_hot_days, _
                                      phpp_means_hot, _
                                      phpp_means_cold, _
                                      Prn_Strahlungsregion, _
                                      ta_extra, _
                                      gh_extra, _
                                      randomseed, _
                                      phpp_runs, _
                                      imp_gh, _
                                      UseImportedTemperature, _
                                      sindex, _
                                      bn_quality, _
                                      gh_quality_Ip, _
                                      gh_qualityM, _
                                      gh_variability, _
                                      gk_quality, _
                                      tt_quality_Ip, _
                                      gh_trendM, _
                                      shf, _
                                      shhf, _
                                      shhif, _
                                      ghmaxf, _
                                      fix_albedo, _
                                      formattyp, _
                                      styp, _
                                      period_adaption, _
                                      period_adaptionR, _
                                      gen_variante, _
                                      tempvariante, _
                                      diffuse_model, _
                                      WindIndex)

      ' Code 38 maps to SAMOutMon in output_prev and to SAMOutput in output_h, the latter with the
      ' STyp, SIndex and SKuerzel extension.
      Case 38
        ' SAMMonSave takes the plain list. skuerzel, although a parameter of output_m, goes only
        ' to the code 10 and 11 monthly writers.
        Call OutPut3.SAMMonSave(monsavename, _
                                drynr, _
                                stramonindex, _
                                tempindex, _
                                sname, _
                                NStatghFlag, _
                                NStatTaFlag, _
                                NStatTdFlag, _
                                NStatRRFlag, _
                                NStatFFFlag, _
                                NStatSdFlag, _
                                NStatRdFlag, _
                                flneigdeg, _
                                flazideg, _
                                nr_cold_days, _
                                nr_hot_days, _
                                phpp_means_hot, _
                                phpp_means_cold, _
                                Prn_Strahlungsregion, _
                                ta_extra, _
                                gh_extra, _
                                randomseed, _
                                phpp_runs, _
                                imp_gh, _
                                UseImportedTemperature, _
                                sindex, _
                                bn_quality, _
                                gh_quality_Ip, _
                                gh_qualityM, _
                                gh_variability, _
                                gk_quality, _
                                tt_quality_Ip, _
                                gh_trendM, _
                                shf, _
                                shhf, _
                                shhif, _
                                ghmaxf, _
                                fix_albedo, _
                                formattyp, _
                                styp, _
                                period_adaption, _
                                period_adaptionR, _
                                gen_variante, _
                                tempvariante, _
                                diffuse_model)


      ' Code 39 is the last code below 90 that has a Case. Codes 40 to 89 fall through all three
      ' dispatchers without writing anything.
      Case 39
        ' TRY2Monsave gets the same list as TRYMonsave does for code 13. Their output_h writers
        ' also share the short form of savename, shf and sname.
        Call OutPut3.TRY2Monsave(monsavename, _
                                 drynr, _
                                 stramonindex, _
                                 tempindex, _
                                 sname, _
                                 NStatghFlag, _
                                 NStatTaFlag, _
                                 NStatTdFlag, _
                                 NStatRRFlag, _
                                 NStatFFFlag, _
                                 NStatSdFlag, _
                                 NStatRdFlag, _
                                 flneigdeg, _
                                 flazideg, _
                                 nr_cold_days, _
                                 nr_hot_days, _
                                 phpp_means_hot, _
                                 phpp_means_cold, _
                                 Prn_Strahlungsregion, _
                                 ta_extra, _
                                 gh_extra, _
                                 randomseed, _
                                 phpp_runs, _
                                 imp_gh, _
                                 UseImportedTemperature, _
                                 sindex, _
                                 bn_quality, _
                                 gh_quality_Ip, _
                                 gh_qualityM, _
                                 gh_variability, _
                                 gk_quality, _
                                 tt_quality_Ip, _
                                 gh_trendM, _
                                 shf, _
                                 shhf, _
                                 shhif, _
                                 ghmaxf, _
                                 fix_albedo, _
                                 formattyp, _
                                 styp, _
                                 period_adaption, _
                                 period_adaptionR, _
                                 gen_variante, _
                                 tempvariante, _
                                 diffuse_model)

      ' With the four extras appended after diffuse_model, TravMonSave receives 49 arguments, and
      ' datadir, a String, comes last.
      Case 90  ' Trav

        ' Code 90 appends lokal, snmax, snowdaysmorning and datadir. Code 101 passes the same
        ' four values in the same order to a different monthly writer.
        Call OutPut3.TravMonSave(monsavename, _
                                 drynr, _
                                 stramonindex, _
                                 tempindex, _
                                 sname, _
                                 NStatghFlag, _
                                 NStatTaFlag, _
                                 NStatTdFlag, _
                                 NStatRRFlag, _
                                 NStatFFFlag, _
                                 NStatSdFlag, _
                                 NStatRdFlag, _
                                 flneigdeg, _
                                 flazideg, _
                                 nr_cold_days, _
                                 nr_hot_days, _
                                 phpp_means_hot, _
                                 phpp_means_cold, _
                                 Prn_Strahlungsregion, _
                                 ta_extra, _
                                 gh_extra, _
                                 randomseed, _
                                 phpp_runs, _
                                 imp_gh, _
                                 UseImportedTemperature, _
                                 sindex, _
                                 bn_quality, _
                                 gh_quality_Ip, _
                                 gh_qualityM, _
                                 gh_variability, _
                                 gk_quality, _
                                 tt_quality_Ip, _
                                 gh_trendM, _
                                 shf, _
                                 shhf, _
                                 shhif, _
                                 ghmaxf, _
                                 fix_albedo, _
                                 formattyp, _
                                 styp, _
                                 period_adaption, _
                                 period_adaptionR, _
                                 gen_variante, _
                                 tempvariante, _
                                 diffuse_model, _
                                 lokal, _
                                 snmax, _
                                 snowdaysmorning, _
                                 datadir)

      ' Codes 91 to 95 are caught here and write nothing. Because Select Case takes the first
      ' matching Case, this entry also stops them from reaching any later Case that might
      ' include them.
      Case 91 To 95
      ' output_bravarex_monsave takes 46 arguments: the common 45 plus shfgt5, a Boolean placed
      ' after diffuse_model.
      Case 96
        ' Codes 96 and 99 add shfgt5 after the common list. Code 96 matches an empty Case in
        ' output_prev and has no Case in output_h, so this monthly file is the only output
        ' written for it.
        Call OutPut3.output_bravarex_monsave(monsavename, _
                                            drynr, _
                                            stramonindex, _
                                            tempindex, _
                                            sname, _
                                            NStatghFlag, _
                                            NStatTaFlag, _
                                            NStatTdFlag, _
                                            NStatRRFlag, _
                                            NStatFFFlag, _
                                            NStatSdFlag, _
                                            NStatRdFlag, _
                                            flneigdeg, _
                                            flazideg, _
                                            nr_cold_days, _
                                            nr_hot_days, _
                                            phpp_means_hot, _
                                            phpp_means_cold, _
                                            Prn_Strahlungsregion, _
                                            ta_extra, _
                                            gh_extra, _
                                            randomseed, _
                                            phpp_runs, _
                                            imp_gh, _
                                            UseImportedTemperature, _
                                            sindex, _
                                            bn_quality, _
                                            gh_quality_Ip, _
                                            gh_qualityM, _
                                            gh_variability, _
                                            gk_quality, _
                                            tt_quality_Ip, _
                                            gh_trendM, _
                                            shf, _
                                            shhf, _
                                            shhif, _
                                            ghmaxf, _
                                            fix_albedo, _
                                            formattyp, _
                                            styp, _
                                            period_adaption, _
                                            period_adaptionR, _
                                            gen_variante, _
                                            tempvariante, _
                                            diffuse_model, _
                                            shfgt5)

      ' In output_prev, code 98 calls output_minu_OutMon with tempindex appended to the base list.
      Case 98
        ' Code 98 has no Case in output_h. The output_*minuX routines below write minute and
        ' hourly series directly from the data passed to them.
        Call OutPut3.Output_minu_MonSave(monsavename, _
                                         drynr, _
                                         stramonindex, _
                                         tempindex, _
                                         sname, _
                                         NStatghFlag, _
                                         NStatTaFlag, _
                                         NStatTdFlag, _
                                         NStatRRFlag, _
                                         NStatFFFlag, _
                                         NStatSdFlag, _
                                         NStatRdFlag, _
                                         flneigdeg, _
                                         flazideg, _
                                         nr_cold_days, _
                                         nr_hot_days, _
                                         phpp_means_hot, _
                                         phpp_means_cold, _
                                         Prn_Strahlungsregion, _
                                         ta_extra, _
                                         gh_extra, _
                                         randomseed, _
                                         phpp_runs, _
                                         imp_gh, _
                                         UseImportedTemperature, _
                                         sindex, _
                                         bn_quality, _
                                         gh_quality_Ip, _
                                         gh_qualityM, _
                                         gh_variability, _
                                         gk_quality, _
                                         tt_quality_Ip, _
                                         gh_trendM, _
                                         shf, _
                                         shhf, _
                                         shhif, _
                                         ghmaxf, _
                                         fix_albedo, _
                                         formattyp, _
                                         styp, _
                                         period_adaption, _
                                         period_adaptionR, _
                                         gen_variante, _
                                         tempvariante, _
                                         diffuse_model)

      ' Code 99 has a writer in all three dispatchers: output_test_outmon in output_prev and
      ' output_test, with the nine-argument list, in output_h.
      Case 99
        ' The argument list is the same as for code 96, including the trailing shfgt5.
        Call OutPut3.output_test_monsave(monsavename, _
                                         drynr, _
                                         stramonindex, _
                                         tempindex, _
                                         sname, _
                                         NStatghFlag, _
                                         NStatTaFlag, _
                                         NStatTdFlag, _
                                         NStatRRFlag, _
                                         NStatFFFlag, _
                                         NStatSdFlag, _
                                         NStatRdFlag, _
                                         flneigdeg, _
                                         flazideg, _
                                         nr_cold_days, _
                                         nr_hot_days, _
                                         phpp_means_hot, _
                                         phpp_means_cold, _
                                         Prn_Strahlungsregion, _
                                         ta_extra, _
                                         gh_extra, _
                                         randomseed, _
                                         phpp_runs, _
                                         imp_gh, _
                                         UseImportedTemperature, _
                                         sindex, _
                                         bn_quality, _
                                         gh_quality_Ip, _
                                         gh_qualityM, _
                                         gh_variability, _
                                         gk_quality, _
                                         tt_quality_Ip, _
                                         gh_trendM, _
                                         shf, _
                                         shhf, _
                                         shhif, _
                                         ghmaxf, _
                                         fix_albedo, _
                                         formattyp, _
                                         styp, _
                                         period_adaption, _
                                         period_adaptionR, _
                                         gen_variante, _
                                         tempvariante, _
                                         diffuse_model, _
                                         shfgt5)

      ' ZalberaMonSave receives 49 arguments, the same count and trailing order as TravMonSave.
      Case 101
        ' Code 101 receives the same trailing four arguments as code 90. In output_prev, code
        ' 101 is routed together with code 90 to TravOutMon.
        Call OutPut3.ZalberaMonSave(monsavename, _
                                      drynr, _
                                      stramonindex, _
                                      tempindex, _
                                      sname, _
                                      NStatghFlag, _
                                      NStatTaFlag, _
                                      NStatTdFlag, _
                                      NStatRRFlag, _
                                      NStatFFFlag, _
                                      NStatSdFlag, _
                                      NStatRdFlag, _
                                      flneigdeg, _
                                      flazideg, _
                                      nr_cold_days, _
                                      nr_hot_days, _
                                      phpp_means_hot, _
                                      phpp_means_cold, _
                                      Prn_Strahlungsregion, _
                                      ta_extra, _
                                      gh_extra, _
                                      randomseed, _
                                      phpp_runs, _
                                      imp_gh, _
                                      UseImportedTemperature, _
                                      sindex, _
                                      bn_quality, _
                                      gh_quality_Ip, _
                                      gh_qualityM, _
                                      gh_variability, _
                                      gk_quality, _
                                      tt_quality_Ip, _
                                      gh_trendM, _
                                      shf, _
                                      shhf, _
                                      shhif, _
                                      ghmaxf, _
                                      fix_albedo, _
                                      formattyp, _
                                      styp, _
                                      period_adaption, _
                                      period_adaptionR, _
                                      gen_variante, _
                                      tempvariante, _
                                      diffuse_model, _
                                      lokal, _
                                      snmax, _
                                      snowdaysmorning, _
                                      datadir)

    End Select

  End Sub

  ''' <summary>
  ''' Runs the same setup as output_m, then calls the per-format OutMon routine. Each of those
  ''' routines takes its own short argument list instead of the common 45. Unmatched codes write
  ''' nothing and raise no error.
  ''' </summary>
  Public Sub output_prev(ByVal latitudeT As Single, _
                         ByVal longitudeT As Single, _
                         ByVal altitudeT As Single, _
                         ByVal formattyp As Short, _
                         ByVal monsavename As String, _
                         ByVal drynr As Long, _
                         ByVal stramonindex As Short, _
                         ByVal tempindex As Short, _
                         ByVal sname As String, _
                         ByVal NStatghFlag As Short, _
                         ByVal NStatTaFlag As Short, _
                         ByVal NStatTdFlag As Short, _
                         ByVal NStatRRFlag As Short, _
                         ByVal NStatFFFlag As Short, _
                         ByVal NStatSdFlag As Short, _
                         ByVal NStatRdFlag As Short, _
                         ByVal flneigdeg As Short, _
                         ByVal flazideg As Short, _
                         ByVal nr_cold_days As Short, _
                         ByVal nr_hot_days As Short, _
                         ByVal phpp_means_hot As Short, _
                         ByVal phpp_means_cold As Short, _
                         ByVal Prn_Strahlungsregion As String, _
                         ByVal ta_extra As Short, _
                         ByVal gh_extra As Short, _
                         ByVal randomseed As Short, _
                         ByVal phpp_runs As Short, _
                         ByVal imp_gh As Short, _
                         ByVal taimp As Short, _
                         ByVal sindex As String, _
                         ByVal bn_quality As Single, _
                         ByVal gh_quality_Ip As Single, _
                         ByVal gh_qualityM As Single, _
                         ByVal gh_variability As Single, _
                         ByVal gk_quality As Single, _
                         ByVal tt_quality_Ip As Single, _
                         ByVal gh_trendM As Single, _
                         ByVal shf As Boolean, _
                         ByVal shhf As Boolean, _
                         ByVal shhif As Boolean, _
                         ByVal ghmaxf As Boolean, _
                         ByVal fix_albedo As Short, _
                         ByVal styp As Short, _
                         ByVal period_adaption As Short, _
                         ByVal period_adaptionR As Short, _
                         ByVal lang As Short, _
                         ByVal yeary As Short, _
                         ByVal shfgt5 As Boolean, _
                         ByVal lokal As Short, _
                         ByVal snmax As Single, _
                         ByVal snowdaysmorning As Single, _
                         ByVal datadir As String, _
                         ByVal cdhcrit As Single, _
                         ByVal hdhcrit_low As Single, _
                         ByVal hdhcrit_up As Single, _
                         ByVal phpp_type As Short, _
                         ByVal ta_extr As Short, _
                         ByVal ta_year As Short, _
                         ByVal windindex As Short, _
                         ByVal druckindex As Short, _
                         ByVal useranz As Short, _
                         ByVal paramx As ParameterSet, _
                         ByVal skuerzel As String, _
                         ByVal taminsia As Single, _
                         ByVal tzone As Single, _
                         ByVal izrmt As Single)

    ' This setup is identical to the one in output_m and output_h. A change made to one copy but
    ' not the others gives the writers different shared state depending on which entry point ran
    ' last.
    Language = lang

    ' The day-count table is filled again on this entry, so output_prev does not depend on
    ' output_m having run first.
    Call DayNrofMonth()
    ' This runs after Language is stored, in the same order as in the other two dispatchers.
    Call Monatsname()
    ' This completes the month tables before the location is stored. None of the three table
    ' routines takes an argument.
    Call Monatsname_X()

    ' None of the OutMon routines below take latitude as an argument, so it can reach them only
    ' through shared state.
    latitude = latitudeT
    ' longitude is stored in degrees before the radian copy below is computed from it.
    longitude = longitudeT
    ' altitude is stored without conversion, and output_prev does nothing else with it.
    altitude = altitudeT
    ' Same conversion as in output_m, and it reads the latitude and longitude stored just above,
    ' so the order must be kept.
    latrad = latitude * 0.01745329
    ' A longitude of 0 gives 0, and 180 gives 180 * 0.01745329 = 3.1415922 rad, so the sign and
    ' range of lonrad follow the caller's degrees directly.
    lonrad = longitude * 0.01745329
    ' Only yeary goes into yearx. ta_year is a separate parameter that is not stored and reaches
    ' only phppOutMon3l.
    yearx = yeary
    ' output_prev computes neither leap flags nor wind proportions from these values. Only
    ' output_h does that before it dispatches.
    IZZone = tzone
    ' IZRM is stored here as in the other two dispatchers, and none of the calls in this routine
    ' pass izrmt directly.
    IZRM = izrmt

    ' Uses the same codes as output_m, with two exceptions. Code 97 has no Case here, and code
    ' 96 matches an empty Case, so neither writes anything from this routine.
    Select Case formattyp
      ' StandardOutMon gets nine arguments, and its four flags come after tempindex instead of
      ' straight after stramonindex.
      Case 1
        ' Unlike in output_m, each routine here takes its own argument subset and order. Check
        ' the callee's signature before reordering anything. StandardOutMon puts flneigdeg and
        ' sname first.
        Call OutPut3.StandardOutMon(flneigdeg, _
                                    sname, _
                                    stramonindex, _
                                    tempindex, _
                                    shf, _
                                    shhf, _
                                    shhif, _
                                    ghmaxf, _
                                    monsavename)

      ' Code 2 adds one value to the base list, styp.
      Case 2
        ' styp is appended after monsavename. In output_m, HeliosMonSave gets the same value as
        ' the 40th of 45 arguments instead.
        Call OutPut3.HeliosOutMon(stramonindex, _
                                  shf, _
                                  shhf, _
                                  shhif, _
                                  ghmaxf, _
                                  monsavename, _
                                  styp)

      ' Code 3 uses only the base six arguments here, even though its monthly and hourly writers
      ' take much longer lists.
      Case 3
        ' The base order is stramonindex, then the four flags, then monsavename. Most OutMon
        ' routines in this routine use exactly this list.
        Call OutPut3.DOEOutMon(stramonindex, shf, shhf, shhif, ghmaxf, monsavename)

      ' Code 4 uses the base list, like code 3.
      Case 4
        ' SunOutMon gets the same six values, in the same order, as DOEOutMon above.
        Call OutPut3.SunOutMon(stramonindex, shf, shhf, shhif, ghmaxf, monsavename)

      ' UserOutMon receives twelve arguments. Its order tempindex, windindex, druckindex differs
      ' from output_h, where Useroutput gets druckindex first, then tempindex, then windindex.
      Case 5
        ' Code 5 is the only branch here that passes druckindex. It passes it together with
        ' tempindex, windindex, useranz and paramx, and monsavename comes last instead of after
        ' the flags.
        Call OutPut3.UserOutMon(stramonindex, _
                                shf, _
                                shhf, _
                                shhif, _
                                ghmaxf, _
                                tempindex, _
                                windindex, _
                                druckindex, _
                                useranz, _
                                flneigdeg, paramx, monsavename)

      ' Code 6 uses the base list.
      Case 6
        ' MatchOutMon receives the same six arguments as DOEOutMon. Only the target differs.
        Call OutPut3.MatchOutMon(stramonindex, shf, shhf, shhif, ghmaxf, monsavename)

      ' Codes 7, 27, 90, 99 and 101 are the only ones whose OutMon routine receives drynr.
      Case 7
        ' CHBas and PleiCom (code 27) both pass styp and then drynr after monsavename.
        Call OutPut3.CHBasOutMon(stramonindex, _
                                 shf, _
                                 shhf, _
                                 shhif, _
                                 ghmaxf, _
                                 monsavename, _
                                 styp, _
                                 drynr)

      ' Code 8 uses the base list.
      Case 8

        ' These six values are the ones output_m passes to PvSystMonSave at positions 3, 34 to 37
        ' and 1.
        Call OutPut3.PvsystOutMon(stramonindex, shf, shhf, shhif, ghmaxf, monsavename)


      ' Code 9 uses the base list.
      Case 9
        ' TRNSYSOutmon receives no styp or tempindex, so any per-code setting it needs has to be
        ' in shared state already.
        Call OutPut3.TRNSYSOutmon(stramonindex, shf, shhf, shhif, ghmaxf, monsavename)

      ' LESOOutMon takes ten arguments, the base six followed by styp, skuerzel, fix_albedo and
      ' taminsia.
      Case 10

        ' Codes 10 and 11 both pass skuerzel, fix_albedo and taminsia, and code 11 adds lokal,
        ' snmax and snowdaysmorning. fix_albedo is a Short here, while output_h takes a Boolean
        ' of the same name.
        Call OutPut3.LESOOutMon(stramonindex, _
                                shf, _
                                shhf, _
                                shhif, _
                                ghmaxf, _
                                monsavename, _
                                styp, _
                                skuerzel, _
                                fix_albedo, _
                                taminsia)

      ' Code 11's routine takes code 10's list plus three more values.
      Case 11
        ' This is the longest list in this routine, at thirteen arguments. lokal, snmax and
        ' snowdaysmorning follow taminsia in the same relative order they have for codes 90 and
        ' 101, where styp and drynr come before them instead.
        Call OutPut3.sia380_outmon(stramonindex, _
                                   shf, _
                                   shhf, _
                                   shhif, _
                                   ghmaxf, _
                                   monsavename, _
                                   styp, _
                                   skuerzel, _
                                   fix_albedo, _
                                   taminsia, _
                                   lokal, _
                                   snmax, _
                                   snowdaysmorning)

      ' Code 12 uses the base list.
      Case 12
        ' TMY2OutMon gets only the base six, while TMY2Output in output_h also receives STyp,
        ' SIndex and SKuerzel.
        Call OutPut3.TMY2OutMon(stramonindex, shf, shhf, shhif, ghmaxf, monsavename)

      ' Code 13 uses the base list.
      Case 13
        ' TRYOutMon takes the base six, like TRY2OutMon for code 39.
        Call OutPut3.TRYOutMon(stramonindex, shf, shhf, shhif, ghmaxf, monsavename)

      ' StOpOutmon takes eight arguments.
      Case 14
        ' StOp, Spectral and Matrix all pass tempindex and then flneigdeg after monsavename.
        Call OutPut3.StOpOutmon(stramonindex, _
                                shf, _
                                shhf, _
                                shhif, _
                                ghmaxf, _
                                monsavename, _
                                tempindex, flneigdeg)

      ' Code 15 uses the base list.
      Case 15
        ' TPVSolOutMon receives its six arguments in the base order.
        Call OutPut3.TPVSolOutMon(stramonindex, shf, shhf, shhif, ghmaxf, monsavename)

      ' PolySOutMon takes eight arguments, with the four flags placed after tempindex.
      Case 16
        ' PolySOutMon takes sname first, before stramonindex. Its order differs from the
        ' routines that take monsavename last.
        Call OutPut3.PolySOutMon(sname, _
                                 stramonindex, _
                                 tempindex, _
                                 shf, _
                                 shhf, _
                                 shhif, _
                                 ghmaxf, _
                                 monsavename)

      ' Code 17 has the same argument layout as codes 14 and 18.
      Case 17
        ' flneigdeg is the Short parameter of output_prev here, and it comes last.
        Call OutPut3.SpectralOutMon(stramonindex, _
                                    shf, _
                                    shhf, _
                                    shhif, _
                                    ghmaxf, _
                                    monsavename, _
                                    tempindex, _
                                    flneigdeg)

      ' Code 18 follows code 17's list exactly.
      Case 18
        ' MatrixOutMon gets eight arguments, and its last two are tempindex and flneigdeg.
        Call OutPut3.MatrixOutMon(stramonindex, _
                                  shf, _
                                  shhf, _
                                  shhif, _
                                  ghmaxf, _
                                  monsavename, _
                                  tempindex, _
                                  flneigdeg)

      ' Code 19 uses the base list.
      Case 19
        ' PvsOutMon takes six arguments, in the base order.
        Call OutPut3.PvsOutMon(stramonindex, shf, shhf, shhif, ghmaxf, monsavename)

      ' Code 21 uses the base list. Code 20 has no Case here either, so it writes nothing.
      Case 21
        ' HumidOutMon gets no tempindex, even though HumidMonSave receives it at position 4.
        Call OutPut3.HumidOutMon(stramonindex, shf, shhf, shhif, ghmaxf, monsavename)

      ' Code 22 uses the base list.
      Case 22
        ' ESPOutMon takes the six base values, while its hourly counterpart takes twelve.
        Call OutPut3.ESPOutMon(stramonindex, shf, shhf, shhif, ghmaxf, monsavename)

      ' DYNBILOutMon gets seven arguments, with tzone, a Single, last.
      Case 23
        ' tzone is also stored in IZZone above, so the DYNBIL routine can get the same value
        ' either way.
        Call OutPut3.DYNBILOutMon(stramonindex, _
                                  shf, _
                                  shhf, _
                                  shhif, _
                                  ghmaxf, _
                                  monsavename, _
                                  tzone)

      ' phppOutMon3l takes eight arguments: the base six, then ta_year and ta_extr, both Short.
      Case 24, 36
        ' Codes 24 and 36 share this routine. It receives ta_year and ta_extr, not ta_extra;
        ' both ta_extr and ta_extra are parameters of output_prev.
        Call OutPut3.phppOutMon3l(stramonindex, _
                                  shf, _
                                  shhf, _
                                  shhif, _
                                  ghmaxf, _
                                  monsavename, _
                                  ta_year, _
                                  ta_extr)

      ' Code 26 uses the base list.
      Case 26
        ' solar_ripp_outmon receives six arguments in the base order.
        Call OutPut3.solar_ripp_outmon(stramonindex, _
                                       shf, _
                                       shhf, _
                                       shhif, _
                                       ghmaxf, _
                                       monsavename)

      ' Code 27 has the same argument layout as code 7.
      Case 27
        ' PleiCom_outmon receives eight arguments, the same values CHBasOutMon gets for code 7.
        Call OutPut3.PleiCom_outmon(stramonindex, _
                                    shf, _
                                    shhf, _
                                    shhif, _
                                    ghmaxf, _
                                    monsavename, _
                                    styp, _
                                    drynr)

      ' Code 28 appends tempindex to the base list.
      Case 28
        ' tempindex is the seventh argument, directly after monsavename.
        Call OutPut3.GalneLio_outmon(stramonindex, _
                                          shf, _
                                          shhf, _
                                          shhif, _
                                          ghmaxf, _
                                          monsavename, tempindex)


      ' sia2028_outmon takes eight arguments.
      Case 29
        ' sia2028 passes tempindex and then styp after monsavename. GalneLio above passes
        ' tempindex alone.
        Call OutPut3.sia2028_outmon(stramonindex, _
                                    shf, _
                                    shhf, _
                                    shhif, _
                                    ghmaxf, _
                                    monsavename, tempindex, styp)
      ' Code 30 uses the base list.
      Case 30
        ' WacOutMon takes six arguments.
        Call OutPut3.WacOutMon(stramonindex, _
                               shf, _
                               shhf, _
                               shhif, _
                               ghmaxf, _
                               monsavename)

      ' Code 31 uses the base list.
      Case 31
        ' PHLuft_OutMon gets only stramonindex, the flags and monsavename, while PHLuft_MonSave in
        ' output_m receives the whole common list.
        Call OutPut3.PHLuft_OutMon(stramonindex, _
                                   shf, _
                                   shhf, _
                                   shhif, _
                                   ghmaxf, _
                                   monsavename)

      ' Code 32 uses the base list.
      Case 32
        ' IDAICE_OutMon takes the base six, and its hourly counterpart takes the nine-argument
        ' list.
        Call OutPut3.IDAICE_OutMon(stramonindex, _
                                   shf, _
                                   shhf, _
                                   shhif, _
                                   ghmaxf, _
                                   monsavename)

      ' Code 33 uses the base list.
      Case 33
        ' TMY3OutMon takes the base six, the same as TMY2OutMon for code 12.
        Call OutPut3.TMY3OutMon(stramonindex, _
                                shf, _
                                shhf, _
                                shhif, _
                                ghmaxf, _
                                monsavename)

      ' Code 34 uses the base list.
      Case 34
        ' CCM_OutMon takes the base six. The period and variant settings reach only CCM_Output in
        ' output_h and the monthly writers in output_m.
        Call OutPut3.CCM_OutMon(stramonindex, _
                                shf, _
                                shhf, _
                                shhif, _
                                ghmaxf, _
                                monsavename)


      ' AlrarioOutMon takes nine arguments.
      Case 35
        ' Alrario and VipEnergy (code 37) take flneigdeg and sname first, like StandardOutMon.
        ' VipEnergy adds windindex at the end.
        Call OutPut3.AlrarioOutMon(flneigdeg, _
                                     sname, _
                                     stramonindex, _
                                     tempindex, _
                                     shf, _
                                     shhf, _
                                     shhif, _
                                     ghmaxf, _
                                     monsavename)


      ' Code 37 uses the Standard layout plus windindex.
      Case 37
        ' VipEnergyOutMon takes ten arguments, with windindex last. output_prev passes windindex
        ' only to this routine and to UserOutMon.
        Call OutPut3.VipEnergyOutMon(flneigdeg, _
                                     sname, _
                                     stramonindex, _
                                     tempindex, _
                                     shf, _
                                     shhf, _
                                     shhif, _
                                     ghmaxf, _
                                     monsavename, _
                                     windindex)

      ' Code 38 uses the base list.
      Case 38
        ' SAMOutMon takes six arguments.
        Call OutPut3.SAMOutMon(stramonindex, _
                               shf, _
                               shhf, _
                               shhif, _
                               ghmaxf, _
                               monsavename)

      ' Code 39 uses the base list, like code 13.
      Case 39
        ' This is the last base-list call. Codes 40 to 89 have no Case here and write nothing.
        Call OutPut3.TRY2OutMon(stramonindex, shf, shhf, shhif, ghmaxf, monsavename)

      ' Codes 90 and 101 share TravOutMon here with one argument list, although output_m sends
      ' them to different monthly writers.
      Case 90, 101

        ' TravOutMon takes twelve arguments. styp and drynr come first among the extras, then
        ' lokal, snmax, snowdaysmorning and datadir. formattyp is not passed, so nothing in this
        ' argument list tells code 90 from code 101.
        Call OutPut3.TravOutMon(stramonindex, _
                                shf, _
                                shhf, _
                                shhif, _
                                ghmaxf, _
                                monsavename, _
                                styp, _
                                drynr, _
                                lokal, _
                                snmax, _
                                snowdaysmorning, _
                                datadir)
      ' Code 96 is matched so that it stops here, and it writes nothing from this routine.
      Case 96

      ' Code 98 appends tempindex to the base list, like code 28.
      Case 98
        ' output_minu_OutMon takes seven arguments: the base six plus tempindex.
        Call OutPut3.output_minu_OutMon(stramonindex, _
                                        shf, _
                                        shhf, _
                                        shhif, _
                                        ghmaxf, _
                                        monsavename, tempindex)
      ' output_test_outmon starts with flneigdeg and sname, like StandardOutMon, and takes twelve
      ' arguments in all.
      Case 99
        ' Code 99 passes styp, shfgt5 and drynr after monsavename.
        Call OutPut3.output_test_outmon(flneigdeg, _
                                        sname, _
                                        stramonindex, _
                                        tempindex, _
                                        shf, _
                                        shhf, _
                                        shhif, _
                                        ghmaxf, _
                                        monsavename, _
                                        styp, _
                                        shfgt5, _
                                        drynr)
    End Select

  End Sub

  ''' <summary>
  ''' Writes the time-series file for the chosen format. Beyond the setup it shares with the other
  ''' two dispatchers, it sets the leap-year flags and calls winddir_proportion_main before
  ''' dispatching. Several parameters have different types from their namesakes in output_m:
  ''' flneigdeg and flazideg are Single, fix_albedo is Boolean, and SIndex is a Long rather than
  ''' the String sindex. Codes 10, 11, 14, 24, 28, 36, 90, 96, 97, 98 and 101 have no Case here
  ''' and write nothing.
  ''' </summary>
  Public Sub output_h(ByVal latitudeT As Single, _
                      ByVal longitudeT As Single, _
                      ByVal altitudeT As Single, _
                      ByVal formattyp As Short, _
                      ByVal savename As String, _
                      ByVal flneigdeg As Single, _
                      ByVal shf As Boolean, _
                      ByVal shhf As Boolean, _
                      ByVal shhif As Boolean, _
                      ByVal ghmaxf As Boolean, _
                      ByVal fix_albedo As Boolean, _
                      ByVal lang As Short, _
                      ByVal yeary As Short, _
                      ByVal sname As String, _
                      ByVal flazideg As Single, _
                      ByVal useranz As Short, _
                      ByVal paramx As ParameterSet, _
                      ByVal strahlindex As Short, _
                      ByVal STyp As Short, _
                      ByVal SIndex As Long, _
                      ByVal SKuerzel As String, _
                      ByVal datadir As String, _
                      ByVal resolution As Short, _
                      ByVal druckindex As Short, _
                      ByVal tempindex As Short, _
                      ByVal windindex As Short, _
                      ByVal chkKopfzeilen As Boolean, _
                      ByVal drynr As Long, _
                      ByVal shfgt5 As Boolean, _
                      ByVal tzone As Single, _
                      ByVal izrmt As Single, _
                      ByVal period_adaption As Short, _
                      ByVal period_adaptionR As Short, _
                      ByVal gen_variante As Short, _
                      ByVal tempvariante As Short, _
                      ByVal diffuse_model As Short, _
                      ByVal gh_extra As Short, _
                      ByVal ta_extra As Short)

    ' This is the same setup as in output_m and output_prev. Keep the three copies identical.
    Language = lang

    ' The day-count table is refreshed before winddir_proportion_main and every writer below run.
    Call DayNrofMonth()
    ' This is the same month-name call as in the other dispatchers, and it runs after Language is
    ' set.
    Call Monatsname()
    ' This is the third table routine. All three run before the location is stored.
    Call Monatsname_X()

    ' latitude is stored for shared use, and no writer below takes it as an argument.
    latitude = latitudeT
    ' longitude is stored in degrees, and lonrad is derived from it a few lines down.
    longitude = longitudeT
    ' altitude is stored as given, with no conversion.
    altitude = altitudeT
    ' Converts degrees to radians with pi/180, reading the values stored just above; for
    ' example, 47.5 degrees gives 0.8290 rad.
    latrad = latitude * 0.01745329
    ' For a longitude of -0.5 degrees this gives -0.5 * 0.01745329 = -0.0087266 rad.
    lonrad = longitude * 0.01745329
    ' The leap test below reads yearx, not yeary, so this assignment must come before it. Placed
    ' after the test, it would let the flags follow the previous call's year.
    yearx = yeary
    ' IZZone is set before winddir_proportion_main runs, so that routine sees this call's time
    ' zone if it reads it.
    IZZone = tzone
    ' IZRM is stored from izrmt, and no writer below receives izrmt as an argument.
    IZRM = izrmt

    ' Leap-year test: the year must be divisible by 4 and not be 2100. 2024 sets the flags to 1,
    ' while 2023 and 2100 set them to 0, and 2000 passes the Mod 4 test and is set to 1. And
    ' evaluates both sides, but neither side has side effects.
    If (yearx Mod 4) = 0 And yearx <> 2100 Then
      ' All 14 entries, indices 0 to 13, get the same flag, so nothing here varies by index. sy
      ' must have an upper bound of at least 13, or the loop throws IndexOutOfRangeException.
      For i As Integer = 0 To 13
        ' This sets slot i to 1. Across indices 0 to 13, every slot ends up 1 for a year such as
        ' 2024 or 2028. 1900 and 2200 also reach this loop, because only 2100 is excluded.
        sy(i) = 1
      Next
    Else
      ' Years that fail Mod 4, such as 2023 or 2101, reach this branch, and so does 2100 itself.
      For i As Integer = 0 To 13
        ' This clears slot i. After the loop all 14 flags are 0, so no 1 left by an earlier
        ' leap-year call survives into this run.
        sy(i) = 0
      Next
    End If

    ' This runs only on the hourly path, after the year, location and leap flags are stored;
    ' output_m and output_prev do not call it. Keep it after the setup lines if it reads them.
    Call winddir_proportion_main()

    ' Any code without a Case here returns without writing anything or raising an error.
    Select Case formattyp
      ' Code 1 is routed by resolution, which is read here and not passed to either writer.
      Case 1
        ' Only code 1 looks at resolution. Values 0 and 1 choose between two writers, and any
        ' other value writes nothing for this format.
        If resolution = 0 Then
          ' Resolution 0 chooses Standardoutput, with savename, flneigdeg and shf passed in that
          ' order.
          OutPut3.Standardoutput(savename, flneigdeg, shf)
        ElseIf resolution = 1 Then
          ' Resolution 1 chooses Standardday with the same three arguments, so the two writers
          ' differ only in the target.
          OutPut3.Standardday(savename, flneigdeg, shf)
        End If
      ' Code 2 calls its writer with savename only.
      Case 2
        ' No flags, angles or parameters are passed, so anything else HeliosOutput needs has to
        ' come from outside this call.
        OutPut3.HeliosOutput(savename)
      ' DOEMonthFile receives only four arguments, savename, sname, STyp and SIndex, while the
      ' DOEOutput call that follows takes eleven.
      Case 3
        ' Code 3 makes two writer calls with the same savename, DOEMonthFile first and then
        ' DOEOutput, in that order.
        OutPut3.DOEMonthFile(savename, sname, STyp, SIndex)
        ' This call takes eleven arguments. SIndex is a Long and STyp a Short, and both were also
        ' passed to DOEMonthFile just before.
        OutPut3.DOEOutput(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex, STyp, SIndex)
      ' Code 4 passes savename and shf.
      Case 4
        ' SunOutput shares its two-argument form with MatchOutput, TRNSYSOutput and
        ' VipEnergyoutput.
        OutPut3.SunOutput(savename, shf)
      ' Useroutput gets sixteen arguments, and useranz comes before flazideg here, the reverse of
      ' the nine-argument list the other branches use.
      Case 5
        ' This is the only branch that uses chkKopfzeilen, and the only one here that passes
        ' shhf, shhif and ghmaxf as well as shf. It is also the only one that passes druckindex,
        ' tempindex and windindex together.
        OutPut3.Useroutput(savename, chkKopfzeilen, paramx, shf, shhf, shhif, ghmaxf, formattyp, sname, flneigdeg, useranz, flazideg, strahlindex, druckindex, tempindex, windindex)
      ' Code 6 passes savename and shf.
      Case 6
        ' MatchOutput receives only these two values, so anything else it needs is not supplied by
        ' this call.
        OutPut3.MatchOutput(savename, shf)
      ' CHBasOutput takes six arguments.
      Case 7
        ' CHBas is the only branch here that passes drynr or shfgt5. It passes them after STyp
        ' and SIndex, before shf.
        OutPut3.CHBasOutput(savename, STyp, SIndex, drynr, shf, shfgt5)
      ' Code 8 is the first branch here that uses the nine-argument list.
      Case 8
        ' The order is savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx,
        ' strahlindex. formattyp holds 8 in this branch, and eleven later branches use exactly
        ' this order.
        OutPut3.PVSYSTOutput(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex)
      ' Code 9 passes savename and shf.
      Case 9
        ' TRNSYSOutput takes two arguments, the same form SunOutput uses.
        OutPut3.TRNSYSOutput(savename, shf)
      Case 12
        ' TMY2, ESP, sia2028, TMY3 and SAM share one extended list ending in STyp, SIndex,
        ' SKuerzel. DOEOutput uses the same list without SKuerzel.
        OutPut3.TMY2Output(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex, STyp, SIndex, SKuerzel)
      ' Code 13 passes savename, shf and sname.
      Case 13
        ' TRYOutput takes three arguments, with sname third.
        OutPut3.TRYOutput(savename, shf, sname)
      ' Code 15 uses the nine-argument list.
      Case 15
        ' This branch sends the nine-argument list, with formattyp holding 15.
        OutPut3.TPVSolOutput(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex)
      ' Code 16 uses the nine-argument list.
      Case 16
        ' PolySOutput uses the nine-argument list, the same one PVSYSTOutput gets for code 8.
        OutPut3.PolySOutput(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex)
      ' Code 17 uses the nine-argument list.
      Case 17
        ' strahlindex is the ninth and last argument, and it is a parameter of output_h only.
        OutPut3.Spectraloutput(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex)
      ' Code 18 uses the nine-argument list.
      Case 18
        ' Matrixoutput gets the same nine values as Spectraloutput. Only formattyp differs, 18
        ' instead of 17.
        OutPut3.Matrixoutput(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex)
      ' Code 19 uses the nine-argument list.
      Case 19
        ' PVSOutput receives the nine-argument list with formattyp holding 19.
        OutPut3.PVSOutput(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex)
      ' Code 21 uses the nine-argument list, and code 20 has no Case here.
      Case 21
        ' HumidOutput gets the nine-argument list with formattyp holding 21.
        OutPut3.HumidOutput(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex)
      ' Code 22 uses the extended list.
      Case 22
        ' This call takes twelve arguments: the nine-argument list plus STyp, SIndex and SKuerzel.
        ' SKuerzel is a String, like output_prev's skuerzel.
        OutPut3.ESPOutput(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex, STyp, SIndex, SKuerzel)
      Case 23
        ' DYNBIL receives tzone directly, even though IZZone already holds the same value from
        ' the setup.
        OutPut3.DYNBILOutput(savename, shf, tzone)
      ' Code 26 uses the nine-argument list.
      Case 26
        ' solar_ripp_output receives the nine-argument list with formattyp holding 26.
        OutPut3.solar_ripp_output(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex)
      Case 27
        ' PleiCom appends windindex to the common list. It is the only hourly branch besides
        ' code 5 that uses windindex.
        OutPut3.PleiComOutput(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex, windindex)
      ' Code 29 uses the extended list.
      Case 29
        ' sia2028_Output takes the twelve-argument extended list, the same one as TMY2Output.
        OutPut3.sia2028_Output(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex, STyp, SIndex, SKuerzel)
      ' Code 30 uses the nine-argument list.
      Case 30
        ' WACOutput receives the nine-argument list with formattyp holding 30.
        OutPut3.WACOutput(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex)
      ' Code 31 uses the nine-argument list.
      Case 31
        ' PHLuft_output receives the nine-argument list with formattyp holding 31.
        OutPut3.PHLuft_output(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex)
      ' Code 32 uses the nine-argument list.
      Case 32
        ' IDAICE_output receives the nine-argument list with formattyp holding 32.
        OutPut3.IDAICE_output(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex)
      ' Code 33 uses the extended list.
      Case 33
        ' TMY3Output takes the same twelve arguments as TMY2Output for code 12, and only formattyp
        ' differs.
        OutPut3.TMY3Output(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex, STyp, SIndex, SKuerzel)
      ' CCM_Output takes thirteen arguments.
      Case 34
        ' CCM is the only branch that uses period_adaption, period_adaptionR, gen_variante,
        ' tempvariante, diffuse_model, gh_extra and ta_extra. Its order differs from every other
        ' long list: it starts savename, shf, SIndex, sname, tzone.
        OutPut3.CCM_Output(savename, shf, SIndex, sname, tzone, period_adaption, period_adaptionR, STyp, gen_variante, tempvariante, diffuse_model, gh_extra, ta_extra)
      Case 35
        ' Alrario takes flneigdeg before shf, the same order as Standardoutput.
        OutPut3.Alrariooutput(savename, flneigdeg, shf)
      ' Code 37 passes savename and shf.
      Case 37
        ' VipEnergyoutput receives two arguments, so windindex does not reach it on this path.
        OutPut3.VipEnergyoutput(savename, shf)
      ' Code 38 uses the extended list.
      Case 38
        ' SAMOutput takes the twelve-argument extended list.
        OutPut3.SAMOutput(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex, STyp, SIndex, SKuerzel)
      ' Code 39 passes savename, shf and sname.
      Case 39
        ' TRY2Output takes the same three arguments as TRYOutput for code 13.
        OutPut3.TRY2Output(savename, shf, sname)
      ' Code 99 is the highest code with a Case here. Codes above 99, including 101, write nothing
      ' from output_h.
      Case 99
        ' output_test uses the nine-argument list with formattyp holding 99.
        OutPut3.output_test(savename, shf, formattyp, sname, flneigdeg, flazideg, useranz, paramx, strahlindex)

    End Select

  End Sub

  ''' <summary>
  ''' Forwards to OutPut3.GalneLio_Output, the writer that output_h has no Case for. It sets no
  ''' Language, location, year or leap flags itself, so the shared state during the write is
  ''' whatever an earlier dispatcher call left.
  ''' </summary>
  Public Sub output_galnelio(ByVal savename As String, _
                                  ByVal strahlindex As Short, _
                                  ByVal hsdata As HourlyDataSet)

    ' hsdata is handed on unchanged, and nothing here checks it for Nothing.
    Call OutPut3.GalneLio_Output(savename, strahlindex, hsdata)

  End Sub

  ''' <summary>
  ''' Forwards the minute and hourly data to OutPut3.output_minu. Like output_galnelio, it sets no
  ''' shared state, so Language, location and year are those left by the last dispatcher call. The
  ''' four output_*minuX routines differ only in the OutPut3 routine they call.
  ''' </summary>
  Public Sub output_minuX(ByVal savename As String, _
                          ByVal sname As String, _
                          ByVal stramonindex As Short, _
                          ByVal minudat As MinuteData, _
                          ByVal hordat As HourlyData)

    ' minudat and hordat are passed on as given, and nothing here checks them for Nothing.
    Call OutPut3.output_minu(savename, sname, minudat, hordat)

  End Sub

  ''' <summary>
  ''' Same shape as output_minuX, but it calls OutPut3.output_10minu; shared state is again
  ''' whatever the last dispatcher left.
  ''' </summary>
  Public Sub output_10minuX(ByVal savename As String, _
                            ByVal sname As String, _
                            ByVal stramonindex As Short, _
                            ByVal minudat As MinuteData, _
                            ByVal hordat As HourlyData)

    ' This passes the same four arguments, in the same order, as output_minuX does, so
    ' OutPut3.output_10minu must accept savename, sname, minudat and hordat in that order. Nothing
    ' here checks minudat or hordat for Nothing either.
    Call OutPut3.output_10minu(savename, sname, minudat, hordat)

  End Sub

  ''' <summary>
  ''' Same shape as output_minuX, but it calls OutPut3.output_15minu.
  ''' </summary>
  Public Sub output_15minuX(ByVal savename As String, _
                            ByVal sname As String, _
                            ByVal stramonindex As Short, _
                            ByVal minudat As MinuteData, _
                            ByVal hordat As HourlyData)

    ' This passes the same four arguments as the other output_*minuX routines, and their order
    ' must match OutPut3.output_15minu's signature.
    Call OutPut3.output_15minu(savename, sname, minudat, hordat)

  End Sub

  ''' <summary>
  ''' Same shape as output_minuX, but it calls OutPut3.output_60minu.
  ''' </summary>
  Public Sub output_60minuX(ByVal savename As String, _
                            ByVal sname As String, _
                            ByVal stramonindex As Short, _
                            ByVal minudat As MinuteData, _
                            ByVal hordat As HourlyData)

    ' This passes the same four arguments as the other output_*minuX routines, and their order
    ' must match OutPut3.output_60minu's signature.
    Call OutPut3.output_60minu(savename, sname, minudat, hordat)

  End Sub

End Module

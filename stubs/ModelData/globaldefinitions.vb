' Stand-in for the core model library's shared state (module globaldefinitions).
' The real library is the maker's own and cannot be had; this module only holds the fields
' that parts 001, 003 and 004 read and write, with the shapes their loops use.
Public Module globaldefinitions

    Public Enum DataSourceType
        Meteonorm
        ImportedMonthlyData
        ImportedHourlyData
    End Enum

    ' location / run settings (written by 004 PutSettingsIntoGlobaldefinitions, read by 001 before calling get_meteo_*)
    Public STyp As Short ' location/site type (LocationTypes code; 6 = hourly import)
    Public SIndex As Integer ' station index: WMO number or DRY id (passed as CStr(SIndex) to get_meteo_*)
    Public SName As String ' site name
    Public SKuerzel As String ' station short code (Kuerzel)
    Public latitude As Single ' site latitude, decimal degrees
    Public longitude As Single ' site longitude, decimal degrees (east positive)
    Public altitude As Single ' site altitude m a.s.l.
    Public IZZone As Single ' time zone, hours from UTC
    Public IZRM As Short ' time reference in minutes (CalculationSettings.Timereference); IZRS = IZRM/60
    Public IZRS As Single ' time reference in hours (IZRM/60)
    Public lokal As Short ' situation code (LocationSituations)
    Public FlNeigDeg As Single ' inclination of plane, degrees
    Public FlAziDeg As Single ' azimuth of plane, degrees
    Public Fix_Albedo As Single ' fixed albedo, -999 = automatic
    Public drypath As String ' path of DRY file
    Public MeasurementPeriodGlobalRadiation As String ' text of Gh measurement period
    Public MeasurementPeriodTemperature As String ' text of Ta measurement period
    Public yearx As Short ' year of the generated data (2005 default, 2010+10*period for future, import year)
    Public imp2 As mnd_class1.impdata ' monthly imported data fd(0..10,0..11): Gh,Ta,FF,Td,RR,RD,Dh,Tmin,Tmax,Thmin,Thmax (-999 = not given)
    Public importfilename As String ' hourly import file name, "" = none
    Public ImportDataStartMonth As Short ' first month of imported data
    Public ImportDataPeriodLocalized As String ' localized period text of imported data
    Public Period_Adaption As Short ' temperature time period code (TemperatureTimeperiods)
    Public Period_AdaptionR As Short ' radiation time period code (GlobalRadiationTimeperiods)
    Public MonthlyImportDataQualityGh As Integer ' quality flag of imported monthly Gh
    Public MonthlyImportDataQualityTa As Single ' quality flag of imported monthly Ta
    Public HourlyImportFileQualityGh As Integer ' quality flag of imported hourly Gh
    Public HourlyImportFileQualityTa As Single ' quality flag of imported hourly Ta
    Public DataSource As DataSourceType ' enum globaldefinitions.DataSourceType {Meteonorm, ImportedMonthlyData, ImportedHourlyData}
    Public SHHIF As Boolean ' replace high horizons flag
    Public SHHF As Boolean ' horizon flag (passed to output)
    Public SHF As Boolean ' high-horizon flag, set by library result (-1 marker)
    Public SHFGT5 As Boolean ' horizon > 5 deg flag (passed to output)
    Public SIF As Short ' flag (004 sets 0)
    Public SGF As Boolean ' flag (reset in Chain_algorithms)
    Public GhMaxF As Boolean ' Gh max flag passed to output
    Public horiname As String ' horizon: "-999" none, "auto", or file name
    Public TL_varied As Boolean ' turbidity variable
    Public TL_nearest As Boolean ' turbidity from nearest site
    Public tli(12) As Single ' Linke turbidity per month (0..11) + year (12); input from settings.Turbidity
    Public datadir As String ' data directory with trailing backslash
    Public userdir As String ' user directory with trailing backslash
    Public outputdir As String ' output directory with trailing backslash
    Public tempdir As String ' temp directory with trailing backslash
    Public timesys As Short ' time system code
    Public Tilt_model As Short ' tilt model code
    Public diffuse_model As Short ' diffuse model code
    Public clearsky_model As Short ' clear sky model code
    Public gen_variante As Short ' radiation generation model code (RadiationModels)
    Public tempvariante As Short ' temperature model code
    Public RandomSeed As Short ' random seed selector
    Public FutureScenarioModel As FutureScenarioModelType ' enum mnd_70.FutureScenarioModelType {ClimateFit, Mosaic} (top-level enum in namespace)
    Public FutureScenarioName As String ' future scenario name
    Public scenX As Short ' future scenario index
    Public Ta_extr As Short ' temperature extremes mode 0..3
    Public Ta_year As Short ' temperature extremes yearly selector
    Public Ta_WiMo As Short ' temperature extremes winter selector
    Public Ta_SoMo As Short ' temperature extremes summer selector
    Public gh_extr As Short ' radiation extremes mode
    Public Gh_year As Short ' radiation extremes yearly selector
    Public Gh_WiMo As Short ' radiation extremes winter selector
    Public Gh_SoMo As Short ' radiation extremes summer selector
    Public userformatfile As String ' custom output format file
    Public Formattyp As Short ' output format code
    Public nr_cold_days As Short ' PHPP number of cold days
    Public nr_hot_days As Short ' PHPP number of hot days
    Public hdhcrit_low As Short ' PHPP heating criterion low
    Public hdhcrit_up As Short ' PHPP heating criterion up
    Public cdhcrit As Short ' PHPP cooling criterion
    Public Timeperiod_coldest As Short ' PHPP coldest-period averaging hours
    Public nighttimecooling_tempmax As Short ' PHPP night cooling max outer temperature
    Public nighttimecooling_humidmax As Short ' PHPP night cooling max humidity
    Public phpp_means_cold As Boolean ' PHPP
    Public phpp_means_hot As Boolean ' PHPP
    Public phpp_type As Short ' PHPP type
    Public phpp_runs As Short ' PHPP number of runs
    Public CCMIndex As Long ' climate change model index
    Public Language As Short ' UI language code (2 = English)
    Public errorcode As Short ' error code returned by get_meteo_* (0 = ok)

    ' output-control globals read by 001 when calling 003
    Public DRYNr As Short ' DRY number passed to output_m/output_h
    Public StraMonIndex As Short ' radiation unit index (monthly)
    Public StrahlIndex As Short ' radiation unit index (hourly)
    Public TempIndex As Short ' temperature unit index
    Public WindIndex As Short ' wind unit index
    Public DruckIndex As Short ' pressure unit index
    Public useranz As Short ' number of user-selected parameters
    Public ParamX(44) As Short ' user parameter selection, copied into f42s.fd(0..44)
    Public chkKopfzeilen As Short ' header lines flag (0/1)
    Public MNReg As Short ' climate region passed to output_m (OutPut3.29.vb prints its region code)
    Public StraMonEinh As String ' radiation unit text (monthly)
    Public StrahlEinh As String ' radiation unit text (hourly)
    Public DruckEinh As String ' pressure unit text
    Public WindEinh As String ' wind unit text
    Public TrennIndex As Short ' separator index (user format)
    Public TempEinh As String ' temperature unit text
    Public man_tab_index As Short ' UI tab index
    Public CMTabName As String ' path datadir & "cmtable.rdm"
    Public NotPossFlag As Short ' flag reset on errors
    Public ModuleEfficiency As Single ' PV module efficiency
    Public End0 As Single = 999 ' constant 999 (used as -End0 = missing value)

    ' result scalars (written by library/001, read by 003/004)
    Public imp_gh As Boolean ' Gh came from imported data
    Public imp_ta As Boolean ' Ta came from imported data
    Public snowdaysMorning As Short ' snow days (morning)
    Public snmax As Single ' max snow depth
    Public NearestStationGh(5) As String ' nearest stations used for Gh interpolation
    Public NearestStationTa(5) As String ' nearest stations used for Ta interpolation
    Public Gh_share_satellite As Single ' share of satellite data in Gh interpolation
    Public nearestGh_y1 As Short ' nearest Gh station period begin
    Public nearestGh_y2 As Short ' nearest Gh station period end
    Public NStatGhFlag As Short ' interpolation flag Gh
    Public NStatTaFlag As Short ' interpolation flag Ta
    Public NStatTdFlag As Short ' interpolation flag Td
    Public NStatRRFlag As Short ' interpolation flag RR
    Public NStatFFFlag As Short ' interpolation flag FF
    Public NStatSDFlag As Short ' interpolation flag SD
    Public NStatRDFlag As Short ' interpolation flag RD
    Public gh_trendM As Single ' Gh trend
    Public gh_variabilityM As Single ' Gh variability
    Public gh_qualityM As Single ' Gh quality
    Public gh_endperiodM As Short ' Gh measurement end year
    Public gh_durationM As Short ' Gh measurement duration
    Public gh_dist_nearest_statsM As Single ' distance to nearest Gh stations
    Public tt_dist_nearest_statsM As Single ' distance to nearest Ta stations
    Public gh_quality_Ip As Single ' interpolation quality Gh
    Public tt_quality_Ip As Single ' interpolation quality Ta
    Public ff_quality_Ip As Single ' interpolation quality FF
    Public rr_quality_Ip As Single ' interpolation quality RR
    Public td_quality_Ip As Single ' interpolation quality Td
    Public bn_quality As Single ' beam quality
    Public gk_quality As Single ' tilted radiation quality
    Public tt_din As Single ' DIN design temperature
    Public taminsia As Single ' SIA minimum temperature
    Public Prn_Strahlungsregion As String ' climate/radiation region text
    Public gh_10ymin As Single ' Gh P10 (10-year minimum)
    Public gh_10ymax As Single ' Gh P90 (10-year maximum)

    ' loop state shared through the module (!)
    Public dofy As Short ' day of year index 0..365 (shared loop variable)
    Public dofm As Short ' day of month index (shared loop variable)
    Public hi As Short ' hour index 0..23 (shared loop variable)
    Public dpm As Short ' days per month of current month
    Public tnr(13, 1) As Short ' day-of-year offset of month m (1..13) for leap flag (0/1): dofy = dofm + tnr(m+1, sy(m+1))
    Public sy(13) As Short ' leap-year selector per month (0/1), index 1..13
    Public monname(13) As String ' month names 0..11, 12 = year, 13 = header text
    Public hs As Single ' solar elevation (rad) scratch (NOTE: ModelData.Sonne also has a function hs)
    Public Azs As Single ' solar azimuth (rad) scratch
    Public d As Single ' declination scratch (OutPut3.11/12: d = Sonne.get_declination(...))
    Public Param(12) As Short ' station: measured-parameter availability flags (Param(1) Gh, 3 DD, 5 Sd, 7 Rd, 8..12 period-adapted)
    Public ts As Single ' true solar time scratch
    Public ws As Single ' hour angle scratch
    Public sinhs As Single ' sin(hs) scratch
    Public latrad As Single ' latitude in rad
    Public lonrad As Single ' longitude in rad
    Public LaKoX As Single ' Swiss/local grid X coordinate
    Public LaKoY As Single ' Swiss/local grid Y coordinate
    Public cosflneig As Single ' cos(inclination)
    Public sinflneig As Single ' sin(inclination)
    Public flazi As Single ' azimuth in rad
    Public rdiso As Single ' isotropy ratio
    Public rriso As Single ' rest-isotropy ratio
    Public taminT As Single ' scratch daily min
    Public tamaxT As Single ' scratch daily max
    Public t12min As Single ' PHPP scratch
    Public nightcoolposs As Single ' PHPP night cooling possible count
    Public nightcoolNotposs As Single ' PHPP night cooling not possible count
    Public nightcoolNotposs2 As Single ' PHPP count
    Public tij10 As Single ' degree-day scratch
    Public tij12 As Single ' degree-day scratch
    Public tij14 As Single ' degree-day scratch
    Public tijh12 As Single ' degree-hour scratch
    Public tijh24 As Single ' degree-hour scratch
    Public WorldPart As Short ' world region 0..n (Europe, N.America, ...)
    Public Trennz As String ' column separator of output

    ' hourly arrays (dofy 0..365, hour 0..23)
    Public g0h(365, 23) As Single ' extraterrestrial horizontal irradiance
    Public Gh(365, 23) As Single ' global horizontal irradiance W/m2
    Public Bm(365, 23) As Single ' beam normal irradiance
    Public BMh(365, 23) As Single ' beam horizontal irradiance
    Public dh(365, 23) As Single ' diffuse horizontal irradiance
    Public ghlum(365, 23) As Single ' global illuminance
    Public dhlum(365, 23) As Single ' diffuse illuminance
    Public bew(365, 23) As Single ' cloud cover (octas)
    Public ta(365, 23) As Single ' air temperature
    Public td(365, 23) As Single ' dew point temperature
    Public rh(365, 23) As Single ' relative humidity
    Public prs(365, 23) As Single ' air pressure
    Public dd(365, 23) As Single ' wind direction
    Public ff(365, 23) As Single ' wind speed
    Public ffx(365, 23) As Single ' wind gust
    Public Gkh(365, 23) As Single ' global irradiance on tilted plane
    Public Dkh(365, 23) As Single ' diffuse irradiance on tilted plane
    Public ppt(365, 23) As Single ' precipitation
    Public mx(365, 23) As Single ' mixing ratio
    Public tatf(365, 23) As Single ' wet-bulb temperature
    Public rbil(365, 23) As Single ' radiation balance
    Public iru(365, 23) As Single ' longwave upward
    Public ird(365, 23) As Single ' longwave downward
    Public irv(365, 23) As Single ' longwave on vertical
    Public sd(365, 23) As Single ' sunshine duration
    Public sdhor(365, 23) As Single ' sunshine duration with horizon
    Public tsurf(365, 23) As Single ' surface temperature
    Public ghpar(365, 23) As Single ' PAR
    Public drr(365, 23) As Single ' precipitation duration
    Public snta(365, 23) As Single ' snow depth
    Public Gcs(365, 23) As Single ' clear-sky global
    Public gdif(365, 23) As Single ' clear-sky diffuse
    Public albedo(365, 23) As Single ' albedo
    Public ghmp(365, 23) As Single ' Gh (mp) 
    Public pv(365, 23) As Single ' PV output (hourly mean of minute values)
    Public pvpa(365, 23) As Single ' PV per area
    Public gn1(365, 23) As Single ' tilt-move tracker irradiance 1
    Public gn2(365, 23) As Single ' tilt-move tracker irradiance 2
    Public Guva(365, 23) As Single ' UV-A global
    Public gcuva(365, 23) As Single ' UV-A clear sky
    Public dcuva(365, 23) As Single ' UV-A diffuse clear sky
    Public gcuvb(365, 23) As Single ' UV-B clear sky
    Public gcuve(365, 23) As Single ' UV-E clear sky
    Public dcuve(365, 23) As Single ' UV-E diffuse clear sky
    Public guvi(365, 23) As Single ' UV index
    Public guvb(365, 23) As Single ' UV-B global
    Public guve(365, 23) As Single ' UV-E global
    Public guvib(365, 23) As Single ' UV-I-B
    Public duvib(365, 23) As Single ' UV-I-B diffuse
    Public duva(365, 23) As Single ' UV-A diffuse
    Public duvb(365, 23) As Single ' UV-B diffuse
    Public bkz(365, 23) As Single ' direct horizontal (Gh = dh + bkz)
    Public precw(365, 23) As Single ' precipitable water
    Public tsky(365, 23) As Single ' sky temperature
    Public ehx(365, 23) As Single ' emissivity horizontal (hourly)
    Public epy(365, 23) As Single ' hourly (set -999)
    Public tgrd(365, 23) As Single ' ground temperature
    Public wet(365, 23) As Single ' hourly wet flag/value
    Public FFE(365, 23) As Single ' wind component east
    Public FFN(365, 23) As Single ' wind component north
    Public FFaEh(365, 23) As Single ' wind proportion east (hourly)
    Public FFaNh(365, 23) As Single ' wind proportion north (hourly)
    Public FFaSh(365, 23) As Single ' wind proportion south (hourly)
    Public FFaWh(365, 23) As Single ' wind proportion west (hourly)
    Public DkHel(365, 23) As Single ' diffuse on heliostat/facade plane
    Public BnHel(365, 23) As Single ' beam on heliostat plane
    Public dsls(365, 23) As Single ' hourly (days since last snowfall?)
    Public GkHel(4, 365, 23) As Single ' tilted global for 5 planes (4 facades + ...)
    Public hist_schmiede(166, 8783) As Single ' histogram for SolarSchmiede output (rows 165/166 used)

    ' minute arrays (dofy 0..365, minute of day 0..1439)
    Public ghmi(365, 1439) As Short ' minute Gh
    Public dhmi(365, 1439) As Short ' minute Dh
    Public gkmi(365, 1439) As Short ' minute Gk
    Public dkmi(365, 1439) As Short ' minute Dk
    Public gcsmi(365, 1439) As Short ' minute clear sky
    Public pvmi(365, 1439) As Short ' minute PV
    Public tami(365, 1439) As Single ' minute Ta

    ' daily arrays (dofy 0..365)
    Public tl_daily(365) As Single ' daily Linke turbidity
    Public ghdm(365) As Single ' daily mean Gh
    Public taday(365) As Single ' daily mean Ta
    Public tamaxday(365) As Single ' daily max Ta
    Public taminday(365) As Single ' daily min Ta
    Public SAU(7, 365) As Single ' sunrise and sunset (local hours) per day: up to four pairs (part 005 reads 8 fields)
    Public gcuvad(365) As Single ' daily UV
    Public duvad(365) As Single ' daily UV
    Public gcuvbd(365) As Single ' daily UV
    Public dcuvbd(365) As Single ' daily UV
    Public gcuved(365) As Single ' daily UV
    Public dcuved(365) As Single ' daily UV
    Public guvad(365) As Single ' daily UV
    Public guvbd(365) As Single ' daily UV
    Public duvbd(365) As Single ' daily UV
    Public guved(365) As Single ' daily UV
    Public duved(365) As Single ' daily UV
    Public Guvid(365) As Single ' daily UV index
    Public guvibd(365) As Single ' daily UV
    Public duvibd(365) As Single ' daily UV
    Public gkday(365) As Single ' daily Gk
    Public ttday(365) As Single ' daily Ta
    Public tdday(365) As Single ' daily Td
    Public rhday(365) As Single ' daily RH
    Public rrday(365) As Single ' daily RR
    Public pvd(365) As Single ' daily PV
    Public pvpad(365) As Single ' daily PV per area
    Public GHmaxDy(365) As Single ' daily max Gh
    Public DayDkHel(365) As Single ' daily diffuse on helio plane
    Public DayBeam(365) As Single ' daily beam
    Public DayGkHel(4, 365) As Single ' daily Gk on 5 planes
    Public gkheld(4, 365) As Single ' daily Gk helio
    Public rhody(365) As Single ' daily albedo
    Public aot_daily(365) As Single ' daily aerosol optical thickness

    ' monthly arrays (month 0..11, 12 = year)
    Public ghi(12) As Single ' monthly mean Gh
    Public ghmonth(12) As Single ' monthly Gh
    Public ghhmonth(12) As Single ' monthly Gh with horizon
    Public BmMonth(12) As Single ' monthly beam normal
    Public BmhMonth(12) As Single ' monthly beam with horizon
    Public DhMonth(12) As Single ' monthly diffuse
    Public dhhmonth(12) As Single ' monthly diffuse with horizon
    Public ghlumm(12) As Single ' monthly global illuminance
    Public dhlumm(12) As Single ' monthly diffuse illuminance
    Public bgi(12) As Single ' monthly cloud cover (N)
    Public tti(12) As Single ' monthly mean Ta
    Public tamaxdm(12) As Single ' monthly mean of daily Ta max
    Public tamindm(12) As Single ' monthly mean of daily Ta min
    Public maxti(12) As Single ' monthly absolute Ta max
    Public minti(12) As Single ' monthly absolute Ta min
    Public tdi(12) As Single ' monthly Td
    Public rhi(12) As Single ' monthly RH
    Public ppi(12) As Single ' monthly pressure
    Public ddi(12) As Short ' monthly wind direction (DD)
    Public ffi(12) As Single ' monthly wind speed
    Public gkmonth(12) As Single ' monthly Gk
    Public DkMonth(12) As Single ' monthly Dk
    Public rri(12) As Short ' monthly precipitation (RR)
    Public mxmon(12) As Single ' monthly mixing ratio
    Public tpsi(12) As Single ' monthly wet-bulb Tp
    Public rbilmon(12) As Single ' monthly radiation balance
    Public irumon(12) As Single ' monthly longwave up
    Public irdmon(12) As Single ' monthly longwave down
    Public irvmon(12) As Single ' monthly longwave vertical
    Public sdi(12) As Short ' monthly sunshine duration
    Public sdic(12) As Single ' monthly sunshine duration (copy)
    Public sdich(12) As Single ' monthly sunshine duration with horizon
    Public sda(12) As Short ' monthly astronomical sunshine duration
    Public tsi(12) As Single ' monthly surface temperature
    Public ghparm(12) As Single ' monthly PAR
    Public drrmon(12) As Short ' monthly precipitation duration
    Public gcsi(12) As Single ' monthly clear-sky Gh
    Public rho(12) As Single ' monthly albedo
    Public rdi(12) As Single ' monthly rain days
    Public snowmon(12) As Single ' monthly snow
    Public ghex(12) As Single ' monthly extraterrestrial
    Public pvm(12) As Single ' monthly PV
    Public pvpam(12) As Single ' monthly PV per area
    Public Guvam(12) As Single ' monthly UV
    Public gcuvam(12) As Single ' monthly UV
    Public dcuvam(12) As Single ' monthly UV
    Public gcuvbm(12) As Single ' monthly UV
    Public dcuvbm(12) As Single ' monthly UV
    Public gcuvem(12) As Single ' monthly UV
    Public dcuvem(12) As Single ' monthly UV
    Public duvam(12) As Single ' monthly UV
    Public guvbm(12) As Single ' monthly UV
    Public duvbm(12) As Single ' monthly UV
    Public guvem(12) As Single ' monthly UV
    Public duvem(12) As Single ' monthly UV
    Public Guvim(12) As Single ' monthly UV index
    Public Duvim(12) As Single ' monthly UV index diffuse
    Public Guvemm(12) As Single ' monthly erythemal UV
    Public guvibm(12) As Single ' monthly UV
    Public duvibm(12) As Single ' monthly UV
    Public bkmonth(12) As Single ' monthly direct horizontal
    Public precwmon(12) As Single ' monthly precipitable water
    Public tskymon(12) As Single ' monthly sky temperature
    Public Gn1Month(12) As Single ' monthly tracker 1
    Public Gn2Month(12) As Single ' monthly tracker 2
    Public ffei(12) As Single ' monthly wind component east
    Public ffni(12) As Single ' monthly wind component north
    Public FFAE(12) As Single ' monthly wind proportion east
    Public FFAN(12) As Single ' monthly wind proportion north
    Public FFAS(12) As Single ' monthly wind proportion south
    Public FFAW(12) As Single ' monthly wind proportion west
    Public DJ10(12) As Integer ' heating degree days base 10
    Public JC10(12) As Integer ' heating days base 10
    Public DJ12(12) As Integer ' heating degree days base 12
    Public JC12(12) As Integer ' heating days base 12
    Public DJ14(12) As Integer ' heating degree days base 14
    Public JC14(12) As Integer ' heating days base 14
    Public DJ18h(12) As Integer ' heating degree days base 18
    Public JC18h(12) As Integer ' heating days 18
    Public DJ18c(12) As Integer ' cooling degree days 18
    Public JC18c(12) As Integer ' cooling days 18
    Public DJh12(12) As Long ' heating degree hours 12
    Public JCh12(12) As Long ' heating hours 12
    Public DJh24(12) As Long ' heating degree hours 24
    Public JCh24(12) As Long ' heating hours 24
    Public GkvJ10(4) As Single ' tilted radiation on heating days (5 planes)
    Public GkvJ12(4) As Single ' tilted radiation on heating days (5 planes)
    Public GkvJ14(4) As Single ' tilted radiation on heating days (5 planes)
    Public bm_dirx(12) As Single ' monthly beam direction vector x
    Public bm_diry(12) As Single ' monthly beam direction vector y
    Public bm_dirz(12) As Single ' monthly beam direction vector z
    Public MonGkHel(4, 12) As Single ' monthly Gk on 5 planes
    Public MonDkHel(12) As Single ' monthly Dk helio
    Public MonBeam(12) As Single ' monthly beam
    Public moneh(12) As Single ' monthly emissivity horizontal
    Public enthmon(12) As Single ' monthly enthalpy
    Public aotdbi(12) As Single ' monthly aerosol optical depth
    Public phpp_array(10, 15, 1) As Single ' PHPP result table (row 0..10, month/col 0..15, run 0..1)
    Public ydry(12) As Short ' year per month of DRY data

    ' Names under which part 003 reads the same storage
    Public Property UseImportedTemperature As Boolean
        Get
            Return imp_ta
        End Get
        Set(value As Boolean)
            imp_ta = value
        End Set
    End Property
    Public Property GlobalHorizontal As Single()
        Get
            Return ghi
        End Get
        Set(value As Single())
            ghi = value
        End Set
    End Property
    Public Property BeamIrradiance As Single()
        Get
            Return bgi
        End Get
        Set(value As Single())
            bgi = value
        End Set
    End Property
    Public Property AirTemperature As Single()
        Get
            Return tti
        End Get
        Set(value As Single())
            tti = value
        End Set
    End Property
    Public Property RelativeHumidity As Single()
        Get
            Return rhi
        End Get
        Set(value As Single())
            rhi = value
        End Set
    End Property
    Public Property PressureMonthly As Single()
        Get
            Return ppi
        End Get
        Set(value As Single())
            ppi = value
        End Set
    End Property
    Public Property DegreeDays As Short()
        Get
            Return ddi
        End Get
        Set(value As Short())
            ddi = value
        End Set
    End Property
    Public Property WindSpeed As Single()
        Get
            Return ffi
        End Get
        Set(value As Single())
            ffi = value
        End Set
    End Property
    Public Property Precipitation As Short()
        Get
            Return rri
        End Get
        Set(value As Short())
            rri = value
        End Set
    End Property
    ' heating degree days 20/12, printed by the writers beside DJ10 and DJ14
    Public Property DayNumber12 As Integer()
        Get
            Return DJ12
        End Get
        Set(value As Integer())
            DJ12 = value
        End Set
    End Property
    Public Property MonthlyGkValues As Single(,)
        Get
            Return MonGkHel
        End Get
        Set(value As Single(,))
            MonGkHel = value
        End Set
    End Property

End Module

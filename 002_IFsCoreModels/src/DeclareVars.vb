' Declares the program's shared state as one module of public fields, each either a Single scalar
' or a Single array of rank one, two or three, so any code in the program can read and write them
' by bare name without qualification. No field has an initializer: scalars start at 0 and arrays
' start as Nothing, so some routine must ReDim or assign each array before any element is read or
' written, and that sizing has to come first in the call order. A module holds exactly one copy of
' each field for the whole process, so a value written by one routine is seen by every other
' routine until it is overwritten.
Option Strict On

Imports System.Reflection

''' <summary>
''' Members of a VB Module are implicitly Shared and the module can never be instantiated, so there
''' is no per-object copy to pass around; callers reach every field here directly, and any routine
''' that reassigns a field changes it for all other routines at once.
''' </summary>
Public Module DeclareVars

    ''' <summary>
    ''' The single comma makes this a rectangular two-dimensional array with no size yet. It stays
    ''' Nothing, and indexing it throws NullReferenceException, until a ReDim runs. VB upper bounds
    ''' are inclusive, so ReDim sanithhbasictrgtyr(3, 9) allocates 4 by 10, that is 40 elements,
    ''' indexed from (0, 0) to (3, 9).
    ''' </summary>
    Public sanithhbasictrgtyr(,) As Single
    Public sanithhsafetrgtval(,) As Single
    Public sanithhsafetrgtyr(,) As Single
    Public waterhhbasictrgtval(,) As Single
    Public waterhhbasictrgtyr(,) As Single
    Public waterhhsafetrgtval(,) As Single
    ''' <summary>
    ''' A Single keeps about seven significant decimal digits in 32 bits. Until code assigns this
    ''' scalar it holds 0, so any product that uses it yields 0, and any quotient that divides by it
    ''' yields Infinity or NaN rather than an exception.
    ''' </summary>
    Public mfpconvfunc As Single
    ''' <summary>
    ''' With ReDim Preserve only the last dimension of a two-dimensional array like this one may
    ''' change; keeping existing values while changing the first dimension raises an exception at
    ''' run time, so growing the first dimension needs a plain ReDim, which zero-fills every
    ''' element.
    ''' </summary>
    Public MTARIFFTAXR(,) As Single 'CSBUG updated the values
    Public mtarifftaxrm(,) As Single 'CSBUG updated the values
    Public XTARIFFREV(,) As Single 'CSBUG updated the values
    Public XTARIFFTAXR(,) As Single 'CSBUG updated the values
    Public EDPRIPER15TO19(,) As Single
    ''' <summary>
    ''' For a one-dimensional array, ReDim LABWAGESEXRAT(n) allocates n + 1 elements, numbered 0
    ''' through n; after ReDim LABWAGESEXRAT(10), Length is 11, so a loop For k = 1 To 10 leaves
    ''' element 0 at its zero fill while For k = 0 To 10 reaches all of them.
    ''' </summary>
    Public LABWAGESEXRAT() As Single 'Community Sustainability Module
    Public labwagesexratm() As Single 'Community Sustainability Module - Multiplier
    Public XWORKREMITIN() As Single
    Public XWORKREMITOUT() As Single
    Public mfpeconints(,) As Single
    Public hlcomaddprev(,) As Single
    Public hlcomaddmort(,) As Single
    Public HLCOMADDDTHS(,) As Single
    ''' <summary>
    ''' The two commas make this rank three. Its element count is the product of each upper bound
    ''' plus one: ReDim POVSHORT(2, 4, 9) holds 3 × 5 × 10 = 150 Singles, 600 bytes of element data,
    ''' and a third index of 10 is out of range.
    ''' </summary>
    Public POVSHORT(,,) As Single 'CSBUG
    Public XARMS() As Single
    Public MARMS() As Single
    Public xarmsm() As Single
    Public marmsm() As Single
    Public xarmsadd() As Single
    Public marmsadd() As Single
    ''' <summary>
    ''' Comparing a Single with = against small whole numbers such as 0 or 1 is exact, because
    ''' Single represents every integer up to 16,777,216 exactly; a fractional value produced by
    ''' arithmetic, by contrast, may differ in its last bit from a written literal, so an equality
    ''' test on it can be False.
    ''' </summary>
    Public climeconimpperctrysw As Single
    Public bilateralsw As Single
    ''' <summary>
    ''' An array is a reference type, so a statement such as GDPADJ = someOtherArray makes both
    ''' names refer to the same storage, and a later write through either name shows through the
    ''' other; an independent copy needs Array.Copy or Clone.
    ''' </summary>
    Public GDPADJ() As Single
    Public gdpadjsw As Single
    Public FIRMEARN() As Single
    Public FIRMINCDIS() As Single
    ''' <summary>
    ''' For a two-dimensional field like this, GetLength(0) and GetLength(1), or UBound(HHINCDISPC,
    ''' 1) and UBound(HHINCDISPC, 2), report each extent, and Length gives the count of all
    ''' elements: after ReDim HHINCDISPC(4, 2), Length is 15 and UBound(HHINCDISPC, 2) is 2.
    ''' </summary>
    Public HHINCDISPC(,) As Single
    Public HHINCEARN(,) As Single
    Public HHINCDIS(,) As Single
    Public aidrecm() As Single

    ''' <summary>
    ''' This field and the next share rank two, but a shared rank does not make their bounds equal;
    ''' an element-by-element loop over both stays within range only up to the smaller allocation
    ''' and throws IndexOutOfRangeException past it.
    ''' </summary>
    Public WATERFILTERED(,) As Single
    Public waterfilteredm(,) As Single
    Public edyrsagm(,) As Single
    ''' <summary>
    ''' Under Option Strict On a Double cannot narrow to Single implicitly: infinformcoefflabinf =
    ''' 0.25 fails to compile because 0.25 is a Double literal, while 0.25F or CSng(0.25) is
    ''' accepted.
    ''' </summary>
    Public infinformcoefflabinf As Single
    Public randdexpm() As Single
    Public ICTCYBBENTOT() As Single
    Public gdpshadowshrm() As Single
    Public gdpshadowcoeffcorrupt As Single
    Public gdpshadowcoeffintercept As Single
    Public sfintlwarmagm() As Single
    ''' <summary>
    ''' Erase SVDTHSWOMEN returns the field to Nothing, and ReDim without Preserve replaces it with
    ''' a fresh zero-filled array; either statement discards the previous values for every routine
    ''' that reads this field afterwards.
    ''' </summary>
    Public SVDTHSWOMEN() As Single
    Public SVDTHSCHIL() As Single
    Public EDPRIPER15TO24(,) As Single
    Public EDPRIPER(,) As Single
    Public EDPRIPTR() As Single
    Public EDSECPER(,) As Single
    Public EDTERPER(,) As Single
    Public gdpshadowcoefflabinf As Single
    Public gdpshadowcoeffrand As Single
    Public ICTCYBRISKTOT() As Single
    Public ictcybsecuritym() As Single
    Public ictindexm() As Single
    Public ictintnetm() As Single 'Complex ICT
    Public EDSECLOWRENRN(,) As Single
    Public edseclowrenrnm(,) As Single
    Public edqualpriscim(,) As Single
    Public edqualsecmathm(,) As Single
    Public edqualsecreadm(,) As Single
    Public edqualsecscim(,) As Single
    Public edexperprim() As Single
    Public edexperseclowrm() As Single
    Public edexpersecupprm() As Single
    Public POPFOREIGNOUT() As Single
    Public SVDTHSSELFHARM() As Single
    Public SVDTHSCONFLICT() As Single
    Public SVDTHSPOLICS() As Single
    Public SVDTHSWOMENCHILDREN() As Single
    Public SVDTHSOTHERINTERPERSON() As Single
    Public SOCIETALVIOLENCEDEATHS() As Single
    ''' <summary>
    ''' Division among Singles never raises DivideByZeroException: 5F / 0F gives PositiveInfinity
    ''' and 0F / 0F gives NaN. A NaN stored here carries through every later sum or product and
    ''' makes every comparison with it False, so Single.IsNaN is the test that detects it.
    ''' </summary>
    Public SOCIETALVIOLENCEMEASURE() As Single
    Public druginitsw() As Single
    Public gramsperuseramphm() As Single
    Public gramsperusecokem() As Single
    Public edqualsecallm(,) As Single
    Public EDQUALAG15(,) As Single
    Public mfpedqual As Single
    Public EDQUALAG15PRI(,) As Single
    Public EDQUALAG15SEC(,) As Single
    ''' <summary>
    ''' The ^ operator always returns Double in VB, so raising a value to a power taken from this
    ''' array and storing the result in a Single field needs an explicit CSng under Option Strict
    ''' On, for example CSng(x ^ watdemandelas(r, c)).
    ''' </summary>
    Public watdemandelas(,) As Single
    Public landirareaequipelas() As Single
    ''' <summary>
    ''' Integer values widen implicitly to Single and compile under Option Strict On, so desali = 3
    ''' is accepted; whole numbers above 16,777,216 may round, since 16,777,217 stored as a Single
    ''' becomes 16,777,216.
    ''' </summary>
    Public desali As Single
    Public aidrecgovconsecp(,) As Single
    Public LABWAGE(,) As Single
    Public SVDTHSSELFHARMTOT() As Single
    Public SVDTHSSOCIETALVIOLENCETOT() As Single
    Public INFMOR() As Single
    Public NEONATMOR() As Single
    Public neonatmorm() As Single
    Public EDPRIINTNEXT(,) As Single
    Public edmodelsw As Single
    Public EDPRIENRG(,) As Single
    Public edattainsw As Single
    ''' <summary>
    ''' For Each over a multidimensional array visits elements with the last index changing fastest:
    ''' for POPPOVAG sized by ReDim POPPOVAG(1, 1, 2) the order is (0,0,0), (0,0,1), (0,0,2),
    ''' (0,1,0) and on to (1,1,2), twelve elements in all.
    ''' </summary>
    Public POPPOVAG(,,) As Single
    Public POPEDPRI(,) As Single
    Public feddemm() As Single
    Public indemm() As Single
    Public DIPLOINGOPROGRAM() As Single
    Public DIPLOINGOADVOCACY() As Single
    Public diploingoadvocacyconv As Single
    Public diploingoprogramconv As Single
    Public GOVREVCENFRLOCAL() As Single
    Public ICTCYBRISKTOTCUM() As Single
    Public ICTCYBBENEFITCUMNET() As Single
    Public ICTCYBBENEFITNET() As Single
    Public infraelecaccurbancostlower As Single
    ''' <summary>
    ''' A rank-three array is one contiguous rectangular block rather than an array of arrays, so
    ''' every slice along the first index has the same extents in the other two dimensions; no
    ''' single row can be given a shorter length.
    ''' </summary>
    Public hllongvtyalpha(,,) As Single
    Public GOVREVLOCAL() As Single
    Public techconv() As Single 'Community Sustainability Module
    Public GDSLOCAL(,) As Single
    Public GOVREVLOCALTAX() As Single
    Public GOVREVLOCALFRCEN() As Single
    Public infraelecaccrurallife As Single
    Public INFRAELECACCURBANCOST() As Single
    Public EDSECUPPRENRN(,) As Single
    Public edsecupprenrnm(,) As Single
    Public ictcybbenefitm() As Single
    Public ICTCYBSECSPEND() As Single
    Public ictcybevtcostm(,) As Single
    Public ICTCYBEVTCOST() As Single
    Public ICTCYBSECURITY() As Single
    Public ICTCYBOPCOST() As Single
    Public ictcybsecspendm() As Single
    Public ictcybopcostadd() As Single
    Public ictconsurplusm() As Single
    Public EDTERGRSCIEN() As Single
    Public ICTCOMPUTERS() As Single
    Public KNENVINDEX() As Single
    Public KNEXTINDEX() As Single
    Public KNHCINDEX() As Single
    Public KNICTINDEX() As Single
    Public KNINNOVINDEX() As Single
    Public KNTOTALINDEX() As Single
    Public STRDBUSINESS() As Single
    Public hlgbdconvUp As Single
    Public hlstddthsw As Single
    Public hlscaleconvdown As Single
    ''' <summary>
    ''' Array.Clear(INFRAELECACC, 0, INFRAELECACC.Length) resets every element to 0 in place and
    ''' keeps the current bounds, while ReDim allocates a new block; any other variable still
    ''' holding the old reference sees the zeros only in the Array.Clear case.
    ''' </summary>
    Public INFRAELECACC(,) As Single
    Public POPMEDAGE() As Single
    Public GDPRPA() As Single
    Public eninvtm(,) As Single
    Public hlmortcdchldm(,) As Single
    Public POPPREWORK() As Single
    ''' <summary>
    ''' Math.Max and Math.Min have Single overloads, so clamping this scalar between two Single
    ''' values stays Single; Math.Log, Math.Exp and Math.Sqrt take and return Double, and their
    ''' results need CSng before they are stored in a Single field.
    ''' </summary>
    Public incpovlev As Single
    Public edqtqltrm(,) As Single
    Public YIELDINT() As Single
    Public INCOMELT320LN() As Single
    Public INCOMELT550LN() As Single
    ''' <summary>
    ''' ReDim cannot change the number of dimensions: a statement such as ReDim POVCOUNT32(5, 5)
    ''' does not compile, because this field is declared with rank three and every ReDim of it must
    ''' supply exactly three bounds.
    ''' </summary>
    Public POVCOUNT32(,,) As Single
    Public POVGNDRATIO32(,) As Single
    Public POVRATE32(,,) As Single
    Public POVSHORT32(,,) As Single
    Public POPRETIRED() As Single
    Public POPWORKING() As Single
    Public workageentry() As Single
    Public workageretire() As Single
    Public qeunconm(,) As Single
    Public QEUNCON(,) As Single
    Public aquaculm() As Single
    Public aquaculgr() As Single
    Public aquaculconv As Single
    Public workageretirendpctuse() As Single
    Public HDINEW() As Single
    Public ICTBROADDEM() As Single
    Public INCOMELT200LN2005() As Single
    Public POVGAP() As Single
    Public tfrm() As Single
    Public tgrld() As Single
    Public WAP() As Single
    ''' <summary>
    ''' ReDim Preserve on this field while it is still Nothing simply creates the array, so Preserve
    ''' is harmless on first allocation; on later calls it copies the old elements that fit in the
    ''' new bounds and drops those beyond a reduced last dimension.
    ''' </summary>
    Public POVSHORT365(,,) As Single
    Public POVSHORT685(,,) As Single
    Public POVSHORTSEXDIFF365(,) As Single
    Public POVSHORTSEXDIFF685(,) As Single
    Public POV15PCT365(,) As Single
    Public POV15PCT685(,) As Single
    Public POV25PCT365(,) As Single
    Public POV25PCT685(,) As Single
    Public edexpslconv As Single
    Public edexpsuconv As Single
    Public WEP As Single
    Public WFORST As Single
    Public WGDP As Single
    Public govrevtrgtyr As Single
    Public govrevtrgtval() As Single
    Public edseclowrgndreqgrad() As Single
    ''' <summary>
    ''' Because module fields live for the whole process, a second pass through the same code in one
    ''' process starts from whatever value the first pass left in this field unless something
    ''' reassigns it first; a fresh default of 0 comes only with a new process.
    ''' </summary>
    Public baserun As Single
    ''' <summary>
    ''' If this Single is turned into an Integer, CInt rounds half to even, so CInt(2.5F) is 2 and
    ''' CInt(3.5F) is 4; Fix truncates toward zero, giving Fix(-2.5F) = -2, and Int rounds down,
    ''' giving Int(-2.5F) = -3.
    ''' </summary>
    Public ifsexomodeltype As Single
    Public LIQUIDITY() As Single
    Public edsecupprgndreqgrad() As Single
    Public edseclowrgram(,) As Single
    Public edseclowrgradgr(,) As Single
    Public edsecupprgram(,) As Single
    Public resorunconm(,) As Single
    Public resoruncon(,) As Single
    Public etechadvuncon() As Single
    Public CPCTND() As Single
    Public cpctnduse() As Single
    Public GOVHHPENTND() As Single
    Public govhhpentndpctuse() As Single
    Public WORKAGERETIREND() As Single
    Public INFRAROADPAVEDPCNT() As Single
    ''' <summary>
    ''' Array.Copy between arrays of different rank throws RankException, so copying this rank-three
    ''' array into a one-dimensional buffer needs an explicit loop or Buffer.BlockCopy, whose counts
    ''' are in bytes, four per Single element.
    ''' </summary>
    Public DEATHCAT(,,) As Single
    Public HLOBESITY(,) As Single
    Public hlobesitym(,) As Single
    Public HLSMOKING(,) As Single
    Public hlsmokingm(,) As Single
    Public LIFEXPHLM(,) As Single
    Public HLBMI(,) As Single
    Public HLDIABETESRR(,,) As Single
    Public hllongvtystartage() As Single
    Public ICTINTNETHH() As Single
    Public ictintnethhm() As Single
    Public ictcomputersm() As Single
    Public AGP(,) As Single
    Public AGX(,) As Single
    Public AID() As Single
    Public aidlpm As Single
    Public INFRAINDELECCOMPMEANI() As Single
    Public npowf As Single
    Public infrateledtfp As Single
    Public hlsmokingceiling() As Single
    Public infraroadraisetar() As Single
    Public infraroadraiseyrtar() As Single
    ''' <summary>
    ''' Passing this array ByVal to a procedure passes the reference, so the procedure can still
    ''' change its elements and every reader of the field sees the change; only a reassignment of
    ''' the parameter itself stays local to that procedure.
    ''' </summary>
    Public ally(,) As Single
    Public VEHICFLPC() As Single
    Public DEATHTRPV() As Single
    Public edsecupprgradgr(,) As Single
    Public mhw As Single
    Public survseadd() As Single
    Public tradsratadd() As Single
    ''' <summary>
    ''' A value written here is visible at once to every routine in the program, as there is no
    ''' per-caller copy; a routine that reads it before another has written it in the current pass
    ''' gets the value left from earlier, or 0 if nothing has ever been assigned.
    ''' </summary>
    Public iglnk As Single
    Public igdpr() As Single
    Public IMARK As Single
    Public LABS(,) As Single
    Public LAPOPR() As Single
    Public LD(,) As Single
    Public FEMSHRLAB() As Single
    Public GOVBUSCOST() As Single
    Public govbuscostm() As Single
    Public GOVBUSREGIND() As Single
    Public govbusregindm() As Single
    Public ICTCONSURPLUS() As Single
    Public ICTDAMAGECOST() As Single
    Public ICTRISKCOST() As Single
    Public ICTRISKSPENDING() As Single
    Public labinformcoeffed As Single
    Public POVGAP365() As Single
    Public POVGAP685() As Single
    ''' <summary>
    ''' As an index into this array, a Single is a narrowing conversion that Option Strict On
    ''' rejects, so POVRATE365(k, r, c) needs k, r and c as Integer or wrapped in CInt, and CInt
    ''' raises OverflowException for NaN, Infinity or values beyond the Integer range.
    ''' </summary>
    Public POVRATE365(,,) As Single
    Public POVRATE685(,,) As Single
    Public POVCOUNT365(,,) As Single
    Public POVCOUNT685(,,) As Single
    Public POVGNDRATIO365(,) As Single
    Public POVGNDRATIO685(,) As Single
    Public armsimmaxpctmilexp() As Single
    Public MARRIEDFEMSHR(,) As Single
    Public marriedfemshrm(,) As Single
    Public marriageedseclowr(,) As Single
    Public marriageedsecuppr(,) As Single
    Public POPFEM15TO24() As Single
    Public MARRIEDFEMPOP(,) As Single
    Public ageofmarriagem(,) As Single
    Public xwblnfinm() As Single
    Public XIMFSUBF() As Single
    Public labfemshrm() As Single
    ''' <summary>
    ''' Single overflow does not throw: a product that exceeds about 3.4028235E+38 becomes
    ''' PositiveInfinity, and once there it stays infinite through further multiplication;
    ''' subtracting two infinities of the same sign then yields NaN.
    ''' </summary>
    Public ldwf As Single
    Public LIFEXP(,) As Single
    Public democwvlen As Single
    Public DEMOCWVCOUNT As Single
    Public elgrevdebt2 As Single
    Public labretagem() As Single
    Public HTCGRI() As Single
    Public HTCTPI() As Single
    Public gdsbudgetprotec(,) As Single 'CSBUG
    Public gdstrgtval(,) As Single 'CSBUG
    Public gdstrgtyr(,) As Single 'CSBUG
    Public govconswing As Single
    Public gdsbudgetconv(,) As Single 'CSBUG
    Public aidgradpoint As Single 'CSBUG
    Public LANDIRAREAACTUAL() As Single
    Public landirareaactualm() As Single
    Public HLSTUNTWORK() As Single 'CSBUG
    Public bilateraltradeforwardlinksw As Single 'CSBUG
    Public xfdiwgrm As Single 'CSBUG
    Public watprid As Single 'CSBUG
    Public LABPARR(,) As Single 'CSBUG
    Public HDIMF(,) As Single 'CSBUG
    Public watprii As Single 'CSBUG
    Public WATPRICE() As Single 'CSBUG
    Public wastewatertreatedm() As Single 'CSBUG
    Public waterrenewconverge(,) As Single 'CSBUG
    Public watertoyieldswitch() As Single 'CSBUG
    Public AITASK() As Single 'CSBUG
    Public AITASKGR() As Single 'CSBUG
    Public aitaskm() As Single 'CSBUG
    ''' <summary>
    ''' Mod works on Single and keeps the fraction: 7.5F Mod 2F is 1.5F, and the result takes the
    ''' sign of the dividend, so -7.5F Mod 2F is -1.5F.
    ''' </summary>
    Public AIMACHIQ As Single 'CSBUG
    Public aimachiqm As Single 'CSBUG
    Public POVSHORTSEXDIFF(,) As Single ' new variable in IFs Community Sustainability Module
    Public agxm(,) As Single ' new variable in IFs Community Sustainability Module
    Public enmm() As Single ' new variable in IFs Community Sustainability Module
    Public enxm() As Single ' new variable in IFs Community Sustainability Module
    Public msm(,) As Single ' new variable in IFs Community Sustainability Module
    Public xsm(,) As Single ' new variable in IFs Community Sustainability Module
    Public mbasehw As Single
    Public AGTEC() As Single ' new variable in IFs Community Sustainability Module
    Public xcadjsw As Single ' new variable in IFs Community Sustainability Module
    Public GOVREVDOM() As Single ' new variable in IFs Community Sustainability Module
    Public SFDEM() As Single ' new variable in IFs Community Sustainability Module
    Public SFECONDEV() As Single ' new variable in IFs Community Sustainability Module
    Public SFGOV() As Single ' new variable in IFs Community Sustainability Module
    Public SFIMBAL() As Single ' new variable in IFs Community Sustainability Module
    Public labparm(,) As Single
    Public LABUNEMPR() As Single
    Public xworkremitinm() As Single
    Public xworkremitoutm() As Single
    Public elaszsec() As Single
    Public tfpshockadjshr() As Single
    Public malnpoppsw As Single
    Public CLPCMDER() As Single
    Public CLPCCV() As Single
    Public diploembassym() As Single
    Public POPEDSECUPPRGRAD(,) As Single
    Public POPEDTERGRAD(,) As Single
    ''' <summary>
    ''' The Rank property reads 3 for this field once allocated; a general routine that walks any of
    ''' the arrays in this module can branch on Rank and use GetLength(d) for d from 0 to Rank - 1
    ''' to cover all of its elements.
    ''' </summary>
    Public EDPRIENRGGRD(,,) As Single
    Public EDPRIDRPGRD(,,) As Single
    Public EDSECLOWRENRGGRD(,,) As Single
    Public EDSECLOWRDRPGRD(,,) As Single
    Public EDBASENRGGRD(,,) As Single
    Public EDBASDRPGRD(,,) As Single
    Public igdprcor() As Single
    ''' <summary>
    ''' Arrays declared this way are zero-based: VB allows ReDim ken(0 To n, 0 To m) as another
    ''' spelling of ReDim ken(n, m) but rejects any lower bound other than 0.
    ''' </summary>
    Public ken(,) As Single
    Public ENPCAPUT() As Single
    Public wppowhhsw As Single
    Public povagesexagratnat As Single
    Public agmvaluem(,) As Single
    Public agxvaluem(,) As Single
    Public AGEOFMARRIAGE(,) As Single
    Public xfdiwgradd As Single
    Public xportwgrm As Single
    Public IGCF() As Single
    ''' <summary>
    ''' Adding a small amount to a large Single can leave it unchanged: 16,777,216F + 1F is still
    ''' 16,777,216F, so a running total held in a Single stops registering increments of 1 once it
    ''' passes 2^24, and smaller increments much sooner.
    ''' </summary>
    Public numnwplim As Single
    Public ICTINDEX() As Single
    Public ictmobiltechighrt() As Single
    Public ictspendm() As Single
    Public ICTACCSP() As Single
    Public GOVREGQUAL() As Single
    Public infmorttfrlag As Single
    Public elendemict As Single
    Public EDSECTOT(,) As Single
    Public GDPPCP2005() As Single
    Public INCOMELT110LN() As Single
    Public INCOMELT190LN() As Single
    Public EDPRIATTN(,) As Single
    Public hlexpcostgaptohealthel() As Single
    Public hlcostleyrper As Single
    Public hlcostletime As Single
    Public HLCOSTLESUB() As Single
    Public hlcostotherrattarget As Single
    Public ICTMOBILDEM() As Single
    Public INFRAELECGENCAPDEM() As Single
    Public infraelecacctrgtyr() As Single
    Public landarablepot() As Single
    Public HHTOTAL() As Single
    Public labunemprm() As Single
    Public hlmortconstsw(,) As Single
    Public hlstuntchlsw As Single
    Public INFRAROADTOTAL() As Single
    Public POPRURAL() As Single
    Public INFRAELECACCDEM(,) As Single
    Public INFRAROADRAIDEM() As Single
    Public infraelecacctrgtval() As Single
    Public ictbroadtrgtval() As Single
    ''' <summary>
    ''' Clone on this array returns a new rank-three Single array with the same bounds and values,
    ''' typed as Object, so under Option Strict it must be cast back with
    ''' DirectCast(hllongvtybeta.Clone(), Single(,,)) before assignment; since the elements are
    ''' values, the copy is fully independent.
    ''' </summary>
    Public hllongvtybeta(,,) As Single
    Public hllongvtyalphaconv(,) As Single
    Public diplodistancetoeu() As Single
    Public DIPLOEMBASSY() As Single
    Public DIPLOEMBASSYMAX As Single
    Public diploembassymaxm As Single
    Public DIPLOIGO() As Single
    Public DIPLOIGOMAX As Single
    Public diploigomaxm As Single
    Public HHRETIRENEED() As Single
    Public DIPLOTREATY() As Single
    Public DIPLOTREATYMAX As Single
    Public diplotreatymaxm As Single
    Public hltfragehalflife() As Single
    Public hltfragestop() As Single
    Public hltfrageinit() As Single
    Public hltfragepeak() As Single
    Public hltfrpeaklevel() As Single
    Public hlmorbconv As Single
    Public hhsaveneedrat() As Single
    Public GOVEMBED() As Single
    Public ENELECSHRENDEM() As Single
    Public INFRAELECTRANLOSS() As Single
    Public INFRAELECPROD() As Single
    Public INFRAELECADJFACT() As Single
    Public INFRAELECCONSPRODRATIO() As Single
    Public enelecshrendemm() As Single
    Public infraelectranlossm() As Single
    Public GDPPCPMF(,) As Single
    ''' <summary>
    ''' UBound(LABCOEFFS, 3) returns the upper bound of the third dimension, whereas GetUpperBound
    ''' counts dimensions from zero, so LABCOEFFS.GetUpperBound(2) gives the same number; asking
    ''' UBound for a dimension beyond three raises an exception.
    ''' </summary>
    Public LABCOEFFS(,,) As Single
    Public climeconimpsw As Single
    Public climeconimplin As Single
    Public climeconimpsq As Single
    Public CLIMECONIMP() As Single
    Public histgdpforce As Single
    Public ictbroadurimpmax As Single
    Public ictbroadurimpmin As Single
    Public gdsnormalize As Single
    Public infrapubspndflr As Single
    Public infrapubspndflrsw As Single
    Public ensolfueltrgtyr() As Single
    Public mfpinfrte As Single
    Public hlsmkel As Single
    Public hlsmkimeff As Single
    Public gemm() As Single
    Public GOVNUCWP() As Single
    Public govnucwpadd() As Single
    Public hlsmokingtcs() As Single
    Public hlsmokingtcsel As Single
    Public GOVINDSECUR() As Single
    Public GOVINDCAPAC() As Single
    Public GOVINDINCLUS() As Single
    Public GOVINDTOTAL() As Single
    Public govriskm() As Single
    Public govsecrskdiv As Single
    Public govsecrskexp As Single
    Public MFPSCCONFL() As Single
    Public hltfrconv As Single
    Public hlmorbm As Single
    Public HHSAVNEEDSTOCK() As Single
    Public HHSAVSTOCK() As Single
    Public HHSAVSURSTOCK() As Single
    Public retireconsumrat As Single
    Public savingsdiscountrt() As Single
    Public globalfundsrecipients() As Single
    Public AIDREC() As Single
    Public HHINCEARNPC(,) As Single
    Public HHINCDISPERM(,) As Single
    Public ldcropunusedshare() As Single
    Public POV15PCT32(,) As Single
    Public POV25PCT32(,) As Single
    Public POV15PCT55(,) As Single
    Public POV25PCT55(,) As Single
    Public MILEXPSTOCK() As Single
    Public XNFA() As Single
    Public XNIIP() As Single
    Public ENVTEMP() As Single
    Public envtemptoginidomsw As Single
    Public envtemptoginidomel As Single
    ''' <summary>
    ''' A ReDim with an upper bound of -1 in any dimension creates a valid empty array, not Nothing:
    ''' after ReDim SANITHH(-1, 3, 3), Length is 0 and a loop For k = 0 To UBound(SANITHH, 1) runs
    ''' zero times instead of failing.
    ''' </summary>
    Public SANITHH(,,) As Single
    Public workageretiresv As Single
    Public CPREWORK() As Single
    Public CWORKING() As Single
    Public wpextinterv() As Single
    ''' <summary>
    ''' Widening a Single to Double is implicit and exact but exposes the binary value: CSng(0.1)
    ''' widened back to Double reads 0.100000001490116, so sums computed after widening can differ
    ''' from the same sums written with Double literals.
    ''' </summary>
    Public HLSMOKINGIMP(,,) As Single
    Public ENVYLCHG() As Single
    Public envclimsens As Single
    Public trucksconv As Single
    Public TRADSRAT(,) As Single
    Public LABINFORMPCNTINF(,) As Single
    Public LABINFORMPCNTNONINF(,) As Single
    Public gdpinformcoeffintercept As Single
    Public gdpinformcoeffrand As Single
    Public gdpinformcoefflabinf As Single
    Public gdpinformcoeffcorrupt As Single
    Public infinformcoeffintercept As Single
    Public ICTCYBBENTOTCUM() As Single
    Public hlmortcdadltm(,) As Single

    ''' <summary>
    ''' A Single multiplied by an Integer yields a Single, but multiplied by a Double yields a
    ''' Double, so an expression such as WGDPPC * 1.5 must be wrapped in CSng before it is stored in
    ''' any Single field here.
    ''' </summary>
    Public WGDPPC As Single 'fabsen
    Public WPQLI As Single 'fabsen
    Public wpcon As Single     'prup
    Public wpconsq As Single   'prup
    Public wpthrwar As Single 'cnft
    Public WRESER() As Single   'repr
    Public PCONGREATF As Single 'prup   output
    Public PCONGREATEUF As Single 'prup   output
    Public eltfrcon As Single 'lkve    edit replace inputs
    Public eltfrinc As Single 'lkve    edit replace inputs
    Public elascd() As Single 'lkve replace inputs
    Public elasde() As Single 'lkve replace inputs
    Public elasdi As Single '      prup
    Public elashc As Single 'lkve replace inputs
    Public INFRAELEC() As Single 'dmnd
    Public infranetm() As Single 'rats but both edit on input save one
    ''' <summary>
    ''' This field and the four arrays declared right after it all have rank three, but each is
    ''' allocated separately; a loop that walks them together with one index triple is in range only
    ''' while every one of them has been sized to at least those bounds.
    ''' </summary>
    Public WATERHHCOSTLOWER(,,) As Single
    Public waterhhcostlowerm(,,) As Single
    Public waterhhcostlowershr(,,) As Single
    Public WATERHHCOSTHIGHER(,,) As Single
    Public waterhhcosthigherm(,,) As Single
    Public SANITHHCOSTHIGHER(,,) As Single
    Public GOVCORRUPT() As Single
    Public EDYRSAG15TO24(,) As Single
    Public ICTMOBIL() As Single
    Public BIRTHS() As Single
    Public C() As Single
    Public ICTINTNET() As Single 'complex ICt
    Public hlwatsansw As Single 'hlth
    Public ICTSPEND() As Single 'ictk
    Public GDI() As Single 'income
    Public climeconimpstk As Single 'envi
    Public labcoeffsm(,) As Single
    Public labdemsm(,) As Single
    Public MIGRANTSIN() As Single
    Public MIGRANTSOUT() As Single
    Public MIGRATEIN() As Single
    Public migrateinm() As Single
    Public MIGRATEOUT() As Single
    Public migrateoutm() As Single
    Public migratesw As Single
    Public MIGRANTSFORCEDOUT() As Single
    Public EDSECLOWRATTN(,) As Single
    Public EDSECUPPRATTN(,) As Single
    Public INFRAINDTRANCOMPMEANI() As Single
    Public INFRAINDTRANCOMPSDI() As Single
    Public infraindtrancompwt() As Single
    Public INFRAINDWATSAN() As Single
    Public INFRAINDWATSANCOMPMEANI() As Single
    Public ictbroadmobiltrgtval() As Single
    Public INFRAINDWATSANCOMPSDI() As Single
    Public goveffectsetar() As Single
    Public gemseyrtar() As Single
    Public EDTERATTN(,) As Single
    Public govdebtchg() As Single
    Public hdigdppcmaxun() As Single
    Public POV15PCT(,) As Single
    Public minpcgr() As Single
    Public govcorruptseyrtar() As Single
    Public hlmlnsw As Single
    Public edpricostadjgirls() As Single
    Public edpricostadjrural() As Single
    Public edprigndreqintn() As Single
    Public elxpr1 As Single 'fabsen
    Public elxpr2 As Single 'fabsen
    Public MFPRATET() As Single      'educ
    Public X() As Single 'trad
    Public EDQUALPRISCI(,) As Single
    Public EDQUALPRIMATH(,) As Single
    Public EDQUALPRIREAD(,) As Single
    Public EDQUALSECSCI(,) As Single
    Public EDQUALSECMATH(,) As Single
    Public EDQUALSECREAD(,) As Single
    Public EDQUALPRIALL(,) As Single
    Public EDQUALSECALL(,) As Single
    Public migratebalancesw As Single
    Public MIGRANTSFORCEDRETURN() As Single
    Public MIGRANTSVOLIN() As Single
    Public MIGRANTSVOLOUT() As Single
    Public POPREFUGEE() As Single
    Public edqualpriallm(,) As Single
    Public XDEBTRPA() As Single 'govt
    Public actreaon As Single      'prup
    Public agconv As Single      'trad
    Public AGDEM(,) As Single
    Public clpcm(,) As Single
    Public aginvm() As Single
    Public AGM(,) As Single
    Public agon As Single
    Public ICTINTNETBWPU() As Single
    Public ictintnetbwpum() As Single
    Public hivculf() As Single
    Public CO2PER As Single
    Public co2prein As Single
    Public CO2PPM As Single
    Public CONTRUSE() As Single 'Current Use of Water or other Resource for condition of resource module
    Public hlmortmodsw As Single
    Public edtergradgr(,) As Single
    Public elndpow As Single 'demg elasticity, GDP Demand
    Public elprst1 As Single 'fabsen health impact  edit replace input
    Public waterhhm(,,) As Single
    Public sanithhcosthigherm(,,) As Single
    Public SANITHHCOSTLOWER(,,) As Single
    Public sanithhcostlowerm(,,) As Single
    Public sanithhcostlowershr(,,) As Single
    Public SANITHHDEMPOP(,,) As Single
    Public SANITHHDEM(,,) As Single 'IFs Community Sustainability Module
    Public watsafenewsw As Single  'watr
    Public waterhhlifepiped As Single
    Public waterhhlifeboreholetubewell As Single
    Public waterhhlifedugwell As Single
    Public sanithhlifesst As Single
    Public sanithhlifepitlatrinebasic As Single
    Public sanithhlifepitlatrinetrad As Single
    ''' <summary>
    ''' Summing the elements of this array into a Single accumulator rounds at each step, so the
    ''' total can depend on the loop order; accumulating in a Double and converting once with CSng
    ''' at the end keeps the intermediate digits.
    ''' </summary>
    Public WATERHHINVESTMAINT(,,) As Single
    Public WATERHHINVESTCAP(,,) As Single
    Public sanithhbasictrgtval(,) As Single 'IFs Community Sustainability Module
    ''' <summary>
    ''' Array.IndexOf and equality tests on Single elements compare exact bit values, with two
    ''' exceptions: NaN never equals anything, itself included, and -0F equals 0F even though their
    ''' bits differ.
    ''' </summary>
    Public SANITHHINVESTCAP(,,) As Single
    Public SANITHHINVESTMAINT(,,) As Single
    Public sanithhm(,,) As Single
    Public WATERHH(,,) As Single 'IFs Community Sustainability Module
    Public ageofmarriagetfrelas() As Single
    Public WOMENINLEADERSHIP() As Single
    Public FOODINSECURITY(,) As Single
    Public foodinsecuritym(,) As Single
    Public womeninleadershipm() As Single
    Public unpaidlaborm(,) As Single
    Public POP15ANDABOVE(,) As Single
    Public POP25ANDABOVE(,) As Single
    Public WATERHHDEM(,,) As Single
    Public WATERHHTREATED(,,) As Single 'IFs Community Sustainability Module
    Public waterhhtreatedm(,,) As Single 'IFs Community Sustainability Module
    Public INFRAELECACCPOP(,) As Single
    Public WATERHHPOP(,,) As Single
    Public SANITHHPOP(,,) As Single
    Public WATERHHDEMPOP(,,) As Single
    Public watsafefwdsw As Single
    Public waterbudgetprotec() As Single
    Public sanitbudgetprotec() As Single
    Public infrabudgetprotec(,) As Single 'CSModule
    Public elprst2 As Single 'fabsen Health Impact  edit replace input
    Public govcorruptm() As Single
    Public ECONINTEG() As Single   'Political Stability:  Economic Integration
    Public PERSCON() As Single   'Political Stability:  Perceived Government Legitimacy Poll
    Public MFPHC() As Single
    Public tefinfadjm() As Single
    Public gdpinformshrm() As Single
    Public hlincoefgr As Single
    Public hlgbdconvDown As Single
    Public envylchgadd As Single
    Public hltechshift As Single
    Public envco2fert As Single
    Public sanithldsw As Single
    Public watsafhldsw As Single
    Public ensolflhldsw As Single
    Public envpm25hldsw As Single
    Public malnhldsw As Single
    Public sfmassrep() As Single
    Public infrainvmaintpubshrm(,) As Single
    Public infrainvnewpubshrm(,) As Single
    Public INFRAROADDEM() As Single
    Public INFRAROADPAVEDPCNTDEM() As Single
    Public INFRATELEDEM() As Single
    Public CRETIRE() As Single
    Public INFRAROADPAVEDCOST() As Single
    Public hlmortm(,) As Single
    Public hlmorbtomortgthport() As Single 'CSBUG
    Public climeconimpgdppcp As Single
    Public CLIMECONADPT() As Single
    ''' <summary>
    ''' Memory for a rank-three array grows with the product of its extents: ReDim LABDEMS(9, 199,
    ''' 9) holds 10 × 200 × 10 = 20,000 Singles, about 80,000 bytes, allocated as one block and
    ''' released only when no reference to it remains.
    ''' </summary>
    Public LABDEMS(,,) As Single
    Public labmarketsw As Single
    Public elwageunemp1 As Single  'fabsen  unemp    gets destroyed and rewritten in labor market if needed, so not replace input
    Public elwageunemp2 As Single  'fabsen  unemp    gets destroyed and rewritten in labor market if needed, so not replace input
    Public ellabwage1 As Single  'fabsen unemp Destroyed and rewritten in labor market if needed, so not replace input
    Public carabrchng As Single '        rdbr REPLACEMENT INPUT
    Public elfdilifexp As Single 'fdi increase on the effective loss rate if exposure increases
    Public fordecli As Single
    Public protecm(,) As Single
    Public ENSOLFUEL() As Single
    Public ensolfuelm() As Single
    Public HPI1() As Single
    Public ensolfuelsetar() As Single
    Public ensolfuelseyrtar() As Single
    Public extmafuncelectran As Single
    Public extmafuncenelecshr As Single
    Public extmafuncroad As Single
    Public extmafuncroadpaved As Single
    Public extmaposnconvtimeelectran As Single
    Public extmaposnconvtimeenelecshr As Single
    Public extmaposnconvtimeroad As Single
    Public MATPOSTR(,) As Single
    Public mprconv As Single    'trad
    Public CARS(,) As Single    'vehic
    Public GEM() As Single
    Public resorm(,) As Single    'resr
    Public RETRAT() As Single       'fseq
    Public SDEATH() As Single
    Public slr As Single
    ''' <summary>
    ''' Whole numbers in the thousands, such as 2000 or 2100, are held exactly by a Single, so
    ''' comparing this field with = against such a number is exact whenever the stored value was
    ''' itself produced only from whole numbers.
    ''' </summary>
    Public MODYEAR As Single   'conind
    Public wagnerc As Single
    Public HHGOVSS(,) As Single
    Public infraelecgencostupper As Single
    Public infraelecgencostm() As Single
    Public hhsizem() As Single
    Public ictbroadlife As Single
    Public ictbroadcostm() As Single
    Public ictmobillife As Single
    Public ictmobilcostm() As Single
    Public infratelecostm() As Single
    Public ictcomputerstecinflection As Single
    Public infrafinon As Single
    Public infraroadpavedcostm() As Single
    Public ictcomputerstechighrt As Single
    Public ictmobilsaturation As Single
    Public ictcomputersteclowrt As Single
    Public ICTBROADMOBILDEM() As Single 'dmnd
    Public ictmobilcostlower As Single
    Public ictmobilcostupper As Single
    Public infraroadpavedcostlower As Single
    Public infraroadpavedcostupper As Single
    Public infraroadpavedlife As Single
    Public TRUCKS(,) As Single
    Public CARSTOT() As Single
    Public TRUCKSTOT() As Single
    Public VEHICLESTOT() As Single
    Public CARSALPC() As Single
    Public TRUCKSALPC() As Single
    Public TRUCKSFL() As Single
    Public TRUCKSFLPC() As Single
    Public LANDAREA() As Single
    Public carstotm() As Single
    Public truckstotm() As Single
    Public SURVSE(,) As Single
    Public ENDEMSH() As Single
    Public ictbroadmobiltrgtyr() As Single 'ShapeTargets
    Public ictbroadtrgtyr() As Single 'ShapeTargets
    Public infraroadraitrgtyr() As Single 'ShapeTargets
    Public INFRAINDELEC() As Single
    Public carsconv As Single
    Public INFRAINDELECCOMPSDI() As Single
    Public infraindeleccompwt() As Single
    Public INFRAINDTRAN() As Single
    Public infraindwatsancompwt() As Single
    Public edpriintngr(,) As Single
    Public edprisurgr(,) As Single
    Public edseclowrtrangr(,) As Single
    Public edtergndreqint() As Single
    Public edtergndreqgrad() As Single
    Public edsecupprgndreqtran() As Single
    Public ldcropm() As Single
    Public goveffectseyrtar() As Single
    ''' <summary>
    ''' A plain ReDim of this field replaces the old block with a new zero-filled one, so any
    ''' routine that kept a local reference to the old block keeps reading the old values until it
    ''' fetches TEFF again.
    ''' </summary>
    Public TEFF(,) As Single
    Public extmafunc As Single
    Public extmaposn As Single
    Public extmaposnconvtime As Single
    Public hlsmokingdecm As Single
    Public hlsmokingfloor() As Single
    Public hlsmokingincm As Single
    Public hlsmokingpeakyr As Single
    Public hlsmokingstsw As Single
    Public agstkadjsw() As Single
    Public agtrdadjsw() As Single
    Public agmm(,) As Single
    Public HLSTUNTCHL() As Single
    Public CHILDDTHR() As Single 'INeeded for target setting
    Public CHLMOR() As Single 'INeeded for target setting
    Public watpricetoylelas() As Single
    Public WATDEMPERHA() As Single
    Public wpindsw As Single
    Public ictmobilsetar As Single
    Public ictmobilseyrtar As Single
    Public INFRACOSTADJFAC() As Single
    Public infracostadjfacconvtime As Single
    Public infraelecaccsetar() As Single
    Public infraelecaccseyrtar() As Single
    Public INFRAINDICTDEM() As Single
    Public INFRAINDTRADDEM() As Single
    Public ellabwage2 As Single  'temp unemployment variable for communities
    Public hdiedyrsmaxun() As Single
    Public hdilifemaxun() As Single
    Public hdiedslemaxun() As Single
    Public edqualag15m(,) As Single
    Public INFRAINVESTMAINTPUB(,) As Single
    Public INFRAINVESTNEWPUB(,) As Single
    Public infraroadraitrgtval() As Single
    Public EDSECLOWRGRATE(,) As Single
    Public EDSECLOWRENRG(,) As Single
    Public EDSECLOWRTOT(,) As Single
    Public EDSECLOWRVOC(,) As Single
    Public EDSECUPPRGRATE(,) As Single
    Public edsecupprtrancap() As Single
    Public EDYRSAG15(,) As Single
    Public EDEXPERSECLOWR() As Single
    Public EDEXPERSECUPPR() As Single
    Public EDTERINT(,) As Single
    Public EDPRIINT(,) As Single
    Public desald As Single
    Public DRUGUSEAMPHETAMINE() As Single
    Public DRUGUSECOCAINE() As Single
    Public DRUGUSEOPIATES() As Single
    Public DRUGUSEPRESCRIPTOPIOID() As Single
    Public druguseamphetaminem() As Single
    Public drugusecocainem() As Single
    Public druguseopiatesm() As Single
    Public druguseprescriptopioidm() As Single
    Public POPFOREIGNIN() As Single
    Public gramsperuseopiatem() As Single
    Public gramspeeruserpresopm() As Single
    Public DRUGUSEGRAMAMPH() As Single
    Public DRUGUSEGRAMSCOKE() As Single
    Public DRUGUSEGRAMOPIATE() As Single
    Public DRUGUSEGRAMPRESOP() As Single
    Public MATMORTRATIO() As Single
    Public HOMICIDEINDEX() As Single
    Public svindexm(,) As Single
    Public GII() As Single
    Public svmulm(,) As Single
    ''' <summary>
    ''' The elements of this array are value-type Singles stored inline, so a freshly allocated
    ''' LABEMPS has every element at 0 rather than Nothing, and an element never written reads as 0,
    ''' indistinguishable from a computed zero.
    ''' </summary>
    Public LABEMPS(,,) As Single 'labor module
    Public LABWAGES(,,) As Single 'labor module
    Public labunemprtrgtval() As Single 'shape targets
    Public labunemprtrgtyr() As Single 'shape targets
    ''' <summary>
    ''' Array.Copy accepts two arrays of the same rank and copies by position in the flattened
    ''' row-major order, so copying LABWAGESSHRSKL into another rank-three array with different
    ''' extents moves values to different index triples rather than matching them dimension by
    ''' dimension.
    ''' </summary>
    Public LABWAGESSHRSKL(,,) As Single   'Labor Wage Module
    Public drugusepolyindex() As Single
    Public drugglobalconv() As Single
    Public ECGRCAPUTGDP(,) As Single
    Public landarablepotmed() As Single
    Public drugglobalconvsw() As Single
    Public svshiftconvyears() As Single
    Public SVDTHSWOMENNOS() As Single
    Public SVDTHSCHILNOS() As Single
    Public SVDTHSPOLICSNOS() As Single
    Public SVDTHSOTHERINTERNOS() As Single
    Public SVDTHSWOMENTOT() As Single
    Public SVDTHSCHILTOT() As Single
    Public SVDTHSPOLICSTOT() As Single
    Public SVDTHSOTHERINTERTOT() As Single
    Public SVDTHSCONFLICTTOT() As Single
    Public svdthsadd(,) As Single
    Public govindsecurconflict As Single 'govc modify inputs and value for govindsecur
    Public govindsecurgovrisk As Single 'governance modify inputs and value for govindsecur
    Public govindsecurviolence As Single 'governance modify inputs and value for govindsecur
    Public edqualsecspndimp As Single  'educ modify inputs and value for edqual   renamed from edqualsecur, changed char
    Public edqualprispndimp As Single  'educ modify inputs and value for edqual   renamed from edqualth, changed char
    Public svtohlsw As Single 'hlth module
    Public ECGRCLIMGDP(,) As Single
    Public edexperterm() As Single 'educ modifty input to value
    Public govindsecurm() As Single  'govc modify inputs and value for govindsecur
    Public edqualsecur As Single 'educ modify inputs and value for edqual
    Public edenrsecur As Single 'educ modify inputs and value for edqual
    Public edqualsecspndimpgov As Single 'edqual conflict and spending implemented using gov module parameter to EDUCATION
    Public edqualsecspndimpthreshold As Single 'edqual conflict and spending implemented using gov module parameter to EDUCATION
    Public edqualprispndimpgov As Single 'edqual conflict and spending implemented using gov module parameter to EDUCATION
    Public edqualprispndimpthreshold As Single 'edqual conflict and spending implemented using gov module parameter to EDUCATION
    Public idsm(,) As Single 'IFs intermediate possible variable
    Public edqualsecspndimpthresholdval As Single 'IFs intermediate possible variable
    Public edqualprispndimpthresholdval As Single 'IFs intermediate possible variable
    Public edqualprimathm(,) As Single 'ifsprotire
    Public edqualprireadm(,) As Single 'ifsprotire
    Public svvionormsw As Single 'Connection between societal violence and the HOMICIDEINDEX
    Public labwageincfac As Single   'Labor Wage Module  Multiplier
    Public mfpiospn As Single
    Public aidrecgovconp() As Single
    Public edterenrgr(,) As Single
    Public EDSECPER15TO24(,) As Single
    Public ECGRCLIMTEF(,) As Single
    Public ECGRINFTEF(,) As Single
    Public edterpushon() As Single
    Public MALNCHPSAM() As Single
    Public malnchpsamm() As Single
    Public SAMADMISSION() As Single
    Public samadmissionm() As Single
    Public SAMAVERTED() As Single
    Public samavertedm() As Single
    Public malnchpsamtostunt As Single
    Public samadmissioncost() As Single
    Public samrrsw As Single
    Public SAMADMISSIONTOTCOST() As Single
    Public diploingoadvocacym() As Single
    Public diploingoprogramm() As Single
    Public malnelimstartyr() As Single
    Public LABWAGEIND() As Single 'Labor Module - LabWage multiplier
    Public malnelimtargetyr() As Single
    Public malelimprecisesw() As Single
    Public malnchpsamadj As Single
    Public samadmissionadd() As Single
    Public INCOMELT310LN() As Single
    Public MALNCHPSAMINC() As Single
    Public EDSECPER20TO24(,) As Single
    Public EDYRSAG20TO29(,) As Single
    Public samadmissionsw As Single
    Public hlstuntyrs As Single  'Input for most HLTH calculations but only used to reset some health variables to input levels
    Public samavertedconvyr As Single
    Public edbudgon() As Single 'educ
    Public eprodr(,) As Single 'prductivity
    Public EPROFITR() As Single
    Public eprohw As Single
    ''' <summary>
    ''' Under Option Strict On, a loop counter declared As Single is allowed but accumulates
    ''' rounding in its steps; For k As Integer over 0 To UBound(etechadv, 1) keeps indices exact
    ''' and needs no conversion when used to index this array.
    ''' </summary>
    Public etechadv(,) As Single
    Public eleniprof2 As Single
    Public migrater() As Single
    Public enrgdpgr() As Single
    Public elastrpr(,) As Single
    Public GS(,) As Single
    Public mfpconv2 As Single
    Public ICTSHR As Single
    Public numnwpgrm() As Single
    Public numnwpgrinc() As Single
    Public hdigdppcmax As Single
    Public OILGPR As Single
    Public PFD(,) As Single
    Public lvcf As Single
    Public I() As Single
    Public WATSAFEDEM(,) As Single
    Public ictbroadteclowrt As Single
    Public ictbroadtecinflection As Single
    Public YLIMPACTWATPRICE() As Single
    Public HLMALARIAINC() As Single
    Public HLMALARIAPREV() As Single
    Public HLMALARIAMORT() As Single
    Public HLHIVINC() As Single
    Public HLHIVPREV() As Single
    Public HLHIVMORT() As Single
    Public HLBEDNETS() As Single
    Public HLHIVART() As Single
    Public hlbednetsm() As Single
    Public sanitationm(,) As Single
    Public wpsysgr As Single
    Public WTHREAT As Single
    ''' <summary>
    ''' Sorting is only defined on one-dimensional arrays, so Array.Sort cannot be applied to this
    ''' two-dimensional field directly; ordering one row requires copying it into a one-dimensional
    ''' array first.
    ''' </summary>
    Public SWINGSTS(,) As Single
    Public POPURBAN() As Single
    Public POPURBGR() As Single
    Public democpolitysetar() As Single
    Public democpolityseyrtar() As Single
    Public govregqualsetar() As Single
    Public govregqualseyrtar() As Single
    Public gemsetar() As Single
    Public govcorruptsetar() As Single
    Public hlsmokingtcsm() As Single
    Public deathtrpvseyrtar() As Single
    Public deathtrpvsetar() As Single
    Public extmaposnconvtimeroadpaved As Single
    Public extmaposnelectran As Single
    Public extmaposnenelecshr As Single
    Public extmaposnroad As Single
    Public extmaposnroadpaved As Single
    Public ictbroadmobilsetar() As Single
    Public ictbroadmobilseyrtar() As Single
    Public ictbroadsetar() As Single
    Public ictbroadseyrtar() As Single
    Public watsafetrgtyr() As Single
    Public EDSECLOWRTRAN(,) As Single
    Public EDSECUPPRTRAN(,) As Single
    Public EDSECLOWRGRADS(,) As Single
    Public edseclowrlen() As Single
    Public EDSECUPPRGRADS(,) As Single
    Public edsecupprlen() As Single 'eduSecUpprGradLen
    Public MFPPCDEM() As Single
    Public sanitnoconsetar() As Single
    Public sanitnoconseyrtar() As Single
    Public watsafenoconsetar() As Single
    Public watsafenoconseyrtar() As Single
    Public watwastetreatsetar() As Single
    Public watwastetreatseyrtar() As Single
    Public mfpdemoc As Single
    Public infraelecaccurbancostm() As Single
    Public infraelecaccurbancostupper As Single
    Public infraelecaccurbanlife As Single
    Public INFRAINDICTZ() As Single
    Public INFRAINDICTZCOMPMEANI() As Single
    Public INFRAINDICTZCOMPSDI() As Single
    Public infraindictzcompwt() As Single
    Public landircostlower As Single
    Public EDSECUPPRENRG(,) As Single
    Public EDSECUPPRTOT(,) As Single
    Public LANDIRAREAEQUIPDEM() As Single
    Public landircostupper As Single
    Public SANITATIONIMPCOST() As Single
    Public sanitationimpcostlower As Single
    Public sanitationimpcostm() As Single
    Public sanitationimpcostupper As Single
    Public sanitationimplife As Single
    Public WATSAFEIMPCOST() As Single
    Public watsafeimpcostlower As Single
    Public watsafeimpcostm() As Single
    Public watsafeimpcostupper As Single
    Public watsafetrgtval() As Single
    Public watsafeimplife As Single
    Public watwastetreatcostlower As Single
    Public watwastetreatcostupper As Single
    Public INFRAINDTRADEXP() As Single
    Public watsafehhconsetar As Single
    Public watsafeimpconsetar As Single
    Public sanitationtrgtval() As Single
    Public sanithhconsetar As Single
    Public EDSECUPPRVOC(,) As Single
    Public malnm() As Single
    Public EDBASENRG(,) As Single
    Public edseclowrgndreqtran() As Single
    Public edseclowrtrancap() As Single
    Public edprigoalexperon() As Single
    Public edprigoalexper() As Single
    Public elagind As Single
    Public ylmaxgr As Single
    Public calmax As Single
    Public calmeatm As Single
    ''' <summary>
    ''' Comparisons involving NaN are all False, so a test such as If CAPUT(r, c) &gt; limit Then
    ''' sends NaN elements to the Else branch, and Math.Max(CAPUT(r, c), 0F) returns NaN rather than
    ''' 0.
    ''' </summary>
    Public CAPUT(,) As Single
    Public caputtar As Single
    Public carinit As Single
    Public edprigndreqsur() As Single
    Public carprein As Single
    Public CBR() As Single
    Public xfdifinm() As Single
    Public CDALF() As Single
    Public cdmf As Single
    Public CDR() As Single
    Public CIVDM() As Single
    Public CLAVAL() As Single
    Public CLD() As Single
    Public CLNEED() As Single
    Public clnf() As Single
    Public clsexp As Single
    Public sanitimpconsetar As Single
    Public xwbsectar() As Single
    Public XWBFLOWS(,) As Single
    Public GINIDOM() As Single
    Public HHPOP(,) As Single
    Public HDI21STFIX() As Single
    Public hdilifemaxf As Single
    Public XFINUNEXP() As Single
    Public AIDSDTHSCM() As Single
    Public hivpeakyr() As Single
    Public infratelecostlower As Single
    Public infratelecostupper As Single
    Public infratelelife As Single
    Public ictbroadmobilcostupper As Single
    Public infraelecgencaplagm As Single
    Public watsafecostlower As Single
    Public watsafecostupper As Single
    Public watsafecostm() As Single
    Public watsafelife As Single
    Public GOVRISK() As Single
    Public WATWASTE() As Single
    Public watwastem() As Single
    Public ictbroadfromtelem As Single
    Public ictbroadmobilm() As Single
    Public ensolfueltrgtval() As Single
    Public NUMNWPGR() As Single
    Public ENVPM2PT5() As Single
    Public HDI() As Single
    Public enml() As Single
    Public NWECIND() As Single
    Public eldemocpro As Single  'modDemo
    Public democimpoth As Single 'modDemo
    Public democimpusn As Single 'modDemo
    Public eldemocimp As Single 'modDemo
    Public malemigr As Single
    Public livhdpro As Single
    Public aiddon() As Single
    Public squeez As Single
    Public carabr As Single
    Public CARANN() As Single
    Public carbtax() As Single
    Public carforst As Single
    Public carfuel1 As Single
    Public carfuel2 As Single
    Public carfuel3 As Single
    Public xhw As Single
    Public wpally As Single
    Public XS(,) As Single
    Public xshift(,) As Single
    Public YL() As Single
    Public labwagem() As Single
    Public hdiedsleminun() As Single
    Public ylexp As Single
    Public ASALABGRRB(,) As Single 'asat
    Public ASAPOPGRRB(,) As Single 'asat
    Public ASAGDPCUMCHG() As Single 'asat
    Public ASAPOPCUMCHG() As Single 'asat
    Public ASALABCUMCHG() As Single 'asat
    Public INDIRECTTAX() As Single
    Public INDIRECTTAXR() As Single
    Public indirecttaxrm() As Single
    Public XFDISTOCK() As Single
    Public ehw As Single
    Public elagmpr1 As Single
    Public elagmpr2 As Single
    Public elagxpr1 As Single
    Public elagxpr2 As Single
    Public envylchgm() As Single
    Public EDPRISUR(,) As Single 'educ
    Public TES() As Single 'educ
    Public GLOBALIZ() As Single
    Public VADDHHU(,) As Single 'Income  corrected so that VADDHH can't be negative given VDHU below it in CL tree must be less than 1
    Public XWBLOANS() As Single 'invest
    Public XIMFCREDIT() As Single 'invest
    Public VADDF(,) As Single
    Public CSHHS(,) As Single
    Public CSHHU(,) As Single
    Public EDPRIGRADS(,) As Single 'eduGradRate replaced by this too.
    Public EDPRITOT(,) As Single
    Public hltechbase As Single
    Public hlobsw As Single
    Public hlsmimpsw As Single
    Public hlvehsw As Single
    Public edexptconv As Single
    Public elhlmortspn As Single 'spending impact on HIV determined infant mortality. Used when spending elasticity is non-linear.
    Public ylhw As Single 'labor module
    Public ylm() As Single 'labor module
    Public LVHERD() As Single ' JUNK
    Public TGRYL() As Single 'JUNK
    Public THREAT(,) As Single 'govt
    Public mfpleadr() As Single 'mfpRates
    Public tmortr As Single
    Public TRADEBAL() As Single 'trad
    Public GOVHHPENT() As Single 'fseq
    Public ASAGDPDMAT(,) As Single 'asat
    Public ASALABDMAT(,) As Single 'asat
    Public ASAPOPDMAT(,) As Single 'asat
    Public ASARAWDMAT(,) As Single 'asat
    Public wpgreat2 As Single 'demg
    ''' <summary>
    ''' POP Is Nothing tests whether this array has been allocated yet; reading POP.Length or
    ''' UBound(POP) while it is still Nothing throws NullReferenceException, so code that may run
    ''' before allocation needs that check first.
    ''' </summary>
    Public POP() As Single 'pop2
    Public INFRAELECGENCAP() As Single
    Public INFRAELECGENCOST() As Single
    Public WATSAFECOST() As Single
    Public ICTBROADCOST() As Single
    Public ICTMOBILCOST() As Single
    Public INFRATELECOST() As Single ' stnetv
    Public SANITATIONCOST() As Single
    Public HHSIZE() As Single
    Public INFRAINVESTNEW(,) As Single
    Public INFRAINVESTMAINT(,) As Single
    Public GDPP() As Single
    Public GDPPC() As Single
    Public GDPPCP() As Single 'gdpMFP
    Public rdinr() As Single 'resr
    Public hlhivartm() As Single
    Public hlmalariaincm() As Single
    Public hlmalariaprevm() As Single
    Public hlmalariamortm() As Single
    Public hlhivincm() As Single
    Public hlhivprevm() As Single
    Public hlhivmortm() As Single
    Public wtempadd As Single   'environm
    Public co2perm As Single    'environm
    Public HLCONDOMUSE() As Single 'health
    Public HLHIVINCPREVR() As Single
    Public HLHIVMORTPREVR() As Single
    Public HLHIVPREVPOPR() As Single
    Public HLMALINCPREVR() As Single
    Public HLMALMORTPREVR() As Single
    Public HLMALPREVPOPR() As Single
    Public hlcondomusem() As Single
    Public cconstsw() As Single
    Public rdm(,) As Single
    Public reac(,) As Single
    Public gdprext() As Single
    Public nmilf() As Single
    Public NPOW() As Single
    Public contrusm() As Single
    Public CPOW() As Single
    Public cpowdf As Single
    Public cpowf() As Single
    Public CRA(,) As Single
    Public CS(,) As Single 'savings
    Public CURACT() As Single 'educ
    Public CWAR(,) As Single
    Public cwarbase(,) As Single
    Public cwarf As Single
    Public CWARPB(,) As Single
    Public cwarsv As Single 'Conflict
    Public DEATHS() As Single 'COnstruction value put into CDR() For net Migration
    Public dkl As Single 'demg
    Public enprixi As Single
    Public drcpow As Single 'demg
    Public drnpow As Single 'demg
    Public dstl As Single 'rema
    Public dstlen As Single 'rema
    Public elinst1 As Single 'fabsen
    Public elinst2 As Single 'fabsen
    Public elinvpr As Single 'savings
    Public elmorinc As Single 'health
    Public ellvhpr1 As Single 'fabsen lvherd Reduce bird/animal disease (lives/million people/year)

    Public ellvhpr2 As Single 'fabsen lvherd Reduce bird/animal disease (lives/million people/year)
    Public elmpr1 As Single
    Public elmpr2 As Single
    Public elasit As Single 'totl
    Public elasmd() As Single
    Public elass(,) As Single
    Public elaszs As Single 'sovr
    Public elenpr As Single
    Public elenpr2 As Single
    Public elerca1 As Single 'bio
    Public elerca2 As Single
    Public HHSAV(,) As Single
    Public FIRMSAV() As Single
    Public FORSAVRPA() As Single
    Public ictmobilteclowrt As Single
    Public ictmobiltecinflection As Single
    Public ictbroadm() As Single
    Public vehicflpcm() As Single
    Public deathtrpvm() As Single
    Public hlmorttranssw As Single
    Public hlmininfmort As Single
    Public HLSTUNT() As Single
    Public mfpstunt As Single
    Public mfphlyld As Single
    Public ENVTPCHG() As Single
    Public watsafem(,) As Single
    Public tmortr2 As Single
    Public edprilen() As Single
    Public edpristart() As Single
    Public enresunce() As Single
    Public EDTERENRG(,) As Single
    Public ensfvent() As Single
    Public hlsolfuelsw As Single 'hlth
    Public hlpm2pt5sw As Single
    Public ENVPRCHG() As Single
    Public SANITATION(,) As Single
    Public POP0TO5() As Single
    Public govconm() As Single
    Public HHDIVINT(,) As Single
    Public swingstsdem(,) As Single
    Public swseffmax As Single
    Public democimpus As Single 'fabsen changes POLITY2
    Public elexpr1 As Single 'fabsen  educ
    Public elexpr2 As Single 'fabsen
    Public elfdpr1 As Single 'fabsen  fedm
    Public elfdpr2 As Single 'fabsen
    Public swseffects As Single 'govc
    Public DEMOCEXP() As Single
    ''' <summary>
    ''' Unlike the array fields, this scalar is stored directly in the module, so there is nothing
    ''' to allocate: it reads 0 from the start of the process, and assigning it never affects any
    ''' array here.
    ''' </summary>
    Public GINI As Single
    Public FIRMINC() As Single
    Public POPGT65() As Single
    Public POPLE15() As Single
    Public POPR() As Single
    Public POWERHH() As Single
    Public PPPCONV() As Single
    Public FREEDOM() As Single 'gove
    Public freedomm() As Single 'gove
    Public FSTOCK(,) As Single
    ''' <summary>
    ''' Sizing is independent per field: ReDim of this array does not touch any other array in the
    ''' module, even one with the same rank, so each two-dimensional field needs its own ReDim
    ''' before use.
    ''' </summary>
    Public GDS(,) As Single 'gds
    Public GDP() As Single 'demograph
    Public birthmshr As Single
    Public YTHBULGE() As Single
    Public elasxinc(,) As Single
    Public elasminc(,) As Single
    Public MODYEARI As Single
    Public DEMOCPOLITY() As Single
    Public democm() As Single
    Public POTSUPRAT() As Single
    Public IALK() As Single
    Public IDS(,) As Single
    Public wvsagesw As Single
    Public carsm(,) As Single
    Public trucksm(,) As Single
    Public infraelecaccm(,) As Single
    Public infraelecconcostr As Single
    Public infraelecconcostu As Single
    Public infraroadpavedpcntm() As Single
    Public cultshmp() As Single 'cultural shape set to mp(manipulated distribution) after shift terms are set
    Public cultshse() As Single 'Set to straight out line w/first years matching the manipulated distribution creating cultural shape equation
    Public contiguity(,) As Single
    Public GOVDEBT() As Single
    Public govfinconv As Single
    Public xfdistockm() As Single
    Public xportfoliom() As Single
    Public ximfcrfinm() As Single
    Public xfdistoutm() As Single
    Public xportstoutm() As Single
    Public ximfcreqr As Single
    Public ximfcrrepr As Single
    Public ximfcrintr As Single
    Public ASAGDP(,) As Single 'asat
    Public ASAPOP(,) As Single 'asat
    Public ASALAB(,) As Single 'asat
    Public govexpm() As Single 'govt
    Public govrevm() As Single 'govt
    Public elgrevdebt1 As Single 'govt
    Public wpgreatthresh As Single 'demg
    Public wpgreat1 As Single 'demg
    Public PQLI() As Single
    Public PRI(,) As Single
    Public prodtf(,) As Single
    Public lks() As Single
    Public tfrmin() As Single
    Public tfrconv As Single
    Public hivpeakr() As Single
    Public hivpeakdef As Single
    Public MALNPOPP() As Single
    Public GOVEFFECT() As Single 'govc
    Public goveffectm() As Single
    Public INFRAROAD() As Single 'stnetv
    Public infraroadm() As Single
    Public GOVREV() As Single
    Public ssweltaxrm() As Single 'govt
    Public SSWELTAX() As Single
    Public GOVEXP() As Single
    Public GOVCON() As Single 'govt
    Public hwf As Single 'health
    Public repayrm() As Single 'resor
    ''' <summary>
    ''' Assigning a new array to this field while a loop elsewhere is iterating a reference it took
    ''' earlier does not disturb that loop, which keeps using the old block; only code that re-reads
    ''' RESER sees the new one.
    ''' </summary>
    Public RESER(,) As Single
    Public resor(,) As Single
    Public GOVHHTRNWEL(,) As Single
    Public govhhtrnpenm(,) As Single
    Public govhhtrnwelm(,) As Single
    Public SAVINGSRPA() As Single
    Public LABSUP(,) As Single
    Public HHINCPC(,) As Single
    Public HDIFLOAT() As Single
    Public EDTOTCOST() As Single
    Public INFRANET() As Single 'STnetv


    Public mfpbasinc As Single
    Public mfpinfict As Single
    Public EXTRASTDRATIO(,) As Single
    Public EDPRICR(,) As Single
    Public enpoilmax() As Single
    Public enpgasmax() As Single
    Public LABINFORMSHR() As Single
    Public GDPINFORMSHR() As Single
    Public edexppconv As Single
    Public INCOMELT125LN2005() As Single
    Public edsecupprtrangr(,) As Single
    Public hlmodelsw As Single 'HEALTH

    ''' <summary>
    ''' Indexing is checked at every access: any index below 0 or above the upper bound of its
    ''' dimension throws IndexOutOfRangeException, so a loop over HLYLD must take its limits from
    ''' UBound per dimension rather than from one shared count.
    ''' </summary>
    Public HLYLD(,,) As Single

    Public edterintgr(,) As Single
    Public HLYLL(,,) As Single
    Public hltechssa As Single
    Public hltechlinc As Single 'EDIT  growth in hltechla between 1980 and 2005
    Public watres() As Single
    Public WATUSE() As Single
    Public WATUSEPC() As Single
    Public ethnic1() As Single
    Public ethnic2() As Single
    Public EXRATE() As Single
    Public XRPA() As Single
    Public MRPA() As Single
    Public elenpst As Single 'edit   delm
    Public elenpst2 As Single 'edit   delm
    Public eleniprof As Single 'edit   trad
    Public PCONSYS As Single 'prup
    Public PCONGREAT As Single
    Public PCONGREATEU As Single
    Public wpwghtpow() As Single 'demg( repr+trade)
    Public LEGITDEMOC() As Single 'gove
    Public HHTAX(,) As Single 'fseq
    Public FIRMTAX() As Single
    Public GOVHHTRN() As Single
    Public SAVINGS() As Single
    Public HHTAXR(,) As Single
    Public hhtaxrm(,) As Single
    Public FIRMTAXR() As Single
    Public firmtaxrm() As Single
    Public SSWELTAXR() As Single
    Public INAG() As Single
    Public infmormax As Single 'education
    Public invm() As Single
    Public INVS(,) As Single
    Public xfdifoutm() As Single
    Public cexovals() As Single 'Manipulable Carbon dioxide emissions, mgmt module
    Public clpcexovals(,) As Single
    Public sanitationexovals(,) As Single
    Public tfrexovals() As Single
    Public watsafeexovals(,) As Single
    Public hlmorthivmalsw As Single
    Public matmortratiom() As Single
    Public MTARIFFREV(,) As Single 'CSBUG   Multilateral Tariff Rate Revenue Vector
    Public IRA() As Single
    Public KAG() As Single
    Public KS(,) As Single
    Public LAB() As Single
    Public EDEXPERPRI() As Single
    Public EDEXPERSEC() As Single
    Public EDEXPERTER() As Single
    Public EDTERGRADS(,) As Single
    Public WLIFE As Single
    Public WLIT As Single
    Public WNPOW As Single
    Public WP() As Single
    Public wpcommun As Single
    Public eumembsw() As Single
    Public wpdemdist As Single
    Public wptrade As Single
    Public wpconmin As Single
    Public wpconeusw As Single
    Public wpconmax As Single
    Public elglinpr As Single 'fabsen
    Public eliasp1 As Single 'fabsen modyear
    Public eliasp2 As Single 'fabsen
    Public elinag1 As Single 'fabsen
    Public elinag2 As Single 'fabsen
    Public enconv As Single
    Public ENDEM() As Single
    Public endemm() As Single
    Public engel() As Single
    Public eninvm() As Single 'for checking investment rate targets
    Public ENM() As Single
    Public enon As Single 'emsc
    ''' <summary>
    ''' ENPR and similar names aside, this field is a plain two-dimensional Single array; element
    ''' (r, c) sits at flat position r × GetLength(1) + c, so in a 3 by 4 allocation element (2, 1)
    ''' is the tenth element, flat position 9.
    ''' </summary>
    Public ENP(,) As Single 'emsc
    Public enpm(,) As Single
    Public ENPRI() As Single
    Public enprix() As Single
    Public WENP() As Single 'demg edit typo of Demg decl
    Public WRESOR() As Single
    Public WTEMP As Single   'environm envi + table
    Public WTRADE As Single
    Public ASAGDPGRRB(,) As Single 'asat
    Public xfdistockr() As Single
    Public VADDHHS(,) As Single
    Public GOVBAL() As Single
    Public XWBLNFOUT() As Single
    Public ICTBROAD() As Single 'stnetv
    Public XFDISTOUT() As Single 'in constructLocalCurr worldbuilder uses xdfisout to build xdisout foeach country
    Public XFDIFIN() As Single
    Public NSGAPRTB As Single  'map
    Public EDPRIENRN(,) As Single
    Public mfpgovcor As Single
    Public mfpinfrel As Single 'mfpInfra sets no shape defaults
    Public mfpinfrrd As Single 'mfpInfra sets no shape defaults
    Public mfpinfrnt As Single 'mfpInfra sets no shape defaults
    Public ST(,) As Single
    Public TAXRA() As Single
    Public GDPR() As Single
    Public FIRMGOVSS() As Single
    Public ASARAW(,) As Single 'asat
    Public elgexpdebt1 As Single 'govt
    Public elgexpdebt2 As Single 'govt
    Public GOVHHTRNPEN(,) As Single
    Public XFDIFOUT() As Single
    Public XFIRMDEBT() As Single
    Public XGOVTDEBT() As Single
    Public GOVTDEBTD() As Single
    Public mortconv As Single 'Used to translate simple mortality into hlth table
    Public mortm() As Single
    Public MORTMG() As Single
    Public lintr As Single
    Public LIT() As Single 'Used to pass literacy to educ
    Public lke() As Single
    Public INCOMELT200CS2005() As Single
    Public INCOMELT125CS2005() As Single
    Public XPORTFOUT() As Single
    Public xportr() As Single 'TABLE
    Public xwbloanr As Single 'TABLe
    Public ximfcreditr As Single 'TABLe
    Public XWBLOANSTOT As Single
    Public glocom As Single
    Public nwarsv As Single 'savings
    Public ofscth As Single 'INVE
    Public QE(,) As Single
    Public qem(,) As Single
    Public rdi() As Single
    Public tconr As Single
    Public envpm2pt5m() As Single ' for ret of envpm2pt5 old name was envpm2
    Public trademax As Single 'MAX trade as % GDP
    Public ttfrr As Single 'JUNK
    Public VADD(,) As Single 'trad
    Public gdsm(,) As Single 'ifsfun
    Public GLDCAP() As Single 'stnetv
    Public MS(,) As Single 'trad
    Public KNOWSOC() As Single
    Public ENRGDP() As Single 'emsc
    Public ENSHO() As Single
    Public ENST() As Single
    Public enxl() As Single
    Public ENX() As Single
    Public epra As Single 'prup
    Public eprafs As Single 'prup
    Public MFPSC() As Single
    Public MFPPC() As Single 'output for MFP
    Public MFPKN() As Single
    Public MFPTOT() As Single
    Public EDPRIINTN(,) As Single
    Public MFPCOR() As Single
    Public MFPBAS() As Single
    Public RANDDEXP() As Single
    Public mfpenpri As Single
    Public mfpedspn As Single
    Public mfphlspn As Single
    Public mfpedyrs As Single
    Public mfplife As Single
    Public mfpefree As Single
    Public mfpfree As Single
    Public mfpgoveff As Single
    Public ENPRR(,) As Single 'The ISTP constraints
    Public salpha() As Single
    Public wpcontiguity As Single
    Public cpowldcf As Single
    Public cultshseload() As Single
    Public POPFOREIGN() As Single
    Public INTR() As Single
    Public lifexpmin As Single
    Public M() As Single
    Public MALNCHIL() As Single
    Public MALNCHP() As Single
    Public FISH() As Single
    Public forestm() As Single 'for checks against historical forest area
    Public FPRI(,) As Single
    Public fpricr1 As Single
    Public fpricr2 As Single
    Public econfreem() As Single
    Public encartpp As Single 'edit   carb
    Public keqshr As Single
    Public NUMNWP() As Single 'MFP Module
    Public XWORKREMIT() As Single
    Public meatmax As Single
    Public NSGAPA As Single
    Public nsdiv As Single
    Public NSGAPR As Single
    Public tradepriceelas(,) As Single
    Public EDSECLOWRPER20TO24(,) As Single
    Public EDSECUPPRPER20TO24(,) As Single
    Public EDTERPER25TO29(,) As Single
    Public EDPRIPERTOT(,) As Single
    Public EDSECLOWRPERTOT(,) As Single
    Public EDSECUPPRPERTOT(,) As Single
    Public EDTERPERTOT(,) As Single
    Public edterenrtrgtyr() As Single
    Public edtergradtrgtyr() As Single
    Public edterinttrgtyr() As Single
    Public taxinfadjm() As Single 'for information based analyses
    Public edpriintntrgtyr() As Single
    Public MIGRATE() As Single
    Public MIGRANTS() As Single
    Public fprihw As Single
    Public fprimt1 As Single
    Public fprimt2 As Single
    Public FPROFITR(,) As Single
    Public democwvmax As Single
    Public DEMOCWVDIR As Single
    Public DEMOCWAVE As Single
    Public cultshts() As Single   ' Shift terms that get calculated from exo series  Not normally saved in any calc only copied to TS(i,zt)  setmodelexovals
    Public CULTREG() As Single
    Public waron As Single '(0 = off, 1 = on. 0.25 chance of Math.round()ing to 0 right now) dPolity(); cconv()
    Public vehfuncsw As Single
    Public POP15TO65() As Single
    Public matpostradd() As Single
    Public femshrgr As Single
    Public wmigrm As Single
    Public ECONFREE() As Single
    Public NSPQLI As Single
    Public NWAR(,) As Single
    Public nwarf As Single
    Public NWARPB(,) As Single
    Public wpdemmin As Single
    Public WPOP As Single
    Public WPOPR As Single
    Public wppowtran1 As Single
    Public XRESERVES() As Single
    Public XPORTFOLIO() As Single
    Public hdilifemax As Single
    Public hivmdcm As Single 'health
    Public XIMFCRFIN() As Single
    Public XIMFCRFOUT() As Single
    Public XWBLNFIN() As Single 'added world bank loan fin
    Public EDTERGRATE(,) As Single
    Public mhwag() As Single
    Public edprisurtrgtyr() As Single
    Public edseclowrtrantrgtyr() As Single
    Public edsecupprtrantrgtyr() As Single 'education targets
    Public EDYRSSLE(,) As Single
    Public edseclowrgratrgtyr() As Single
    Public edsecupprgratrgtyr() As Single 'educ targets end
    ''' <summary>
    ''' Because the rank is fixed at three in this declaration, any routine that fills POVCOUNT must
    ''' supply three indices on every access; POVCOUNT(k, r) with two indices does not compile.
    ''' </summary>
    Public POVCOUNT(,,) As Single
    Public POVRATE(,,) As Single
    Public EDTERTOT(,) As Single
    Public GDSED(,) As Single
    Public mfpadd() As Single
    Public mfpconv() As Single
    ''' <summary>
    ''' A Single field can be incremented in place with MFPRATE(r, c) += x; when x is a Double the
    ''' compound form still needs an explicit CSng(x) under Option Strict On, since the implied sum
    ''' is a Double.
    ''' </summary>
    Public MFPRATE(,) As Single
    Public termtrm As Single
    Public TERMTR As Single
    Public TFR() As Single
    Public WCLPC As Single 'fobs
    Public WCPOW As Single
    Public ylmax() As Single
    Public ZS(,) As Single
    Public cultshtsload() As Single 'Shift terms for culture (pmhw) scaled into reasonable range
    Public SURVSELD() As Single
    Public TRADSRATLD() As Single
    Public HIVRATE() As Single
    Public AIDSDTHS() As Single
    Public INFRAELECACCRURALCOST() As Single
    Public infraelecaccruralcostlower As Single
    Public infraelecaccruralcostm() As Single
    Public infraelecaccruralcostupper As Single
    Public AQUACUL() As Single
    Public FDEM(,) As Single
    Public FEDDEM(,) As Single 'fedm
    Public INDEM(,) As Single ' indem
    Public CLPC(,) As Single
    Public hivtadvr As Single 'modeling input, fraction additional effectiveness               CNFT
    Public HIVTECCNTL As Single 'modelling input, holds adv effect technology level
    Public HIVCASES() As Single 'hivc
    Public hivm() As Single
    Public AIDSDRATE() As Single
    Public CARFOROTH As Single 'rdbr destroyed
    Public hivincr() As Single
    Public SFINTLWARMAG() As Single
    Public SFINTLWARALL() As Single
    Public SFINSTABMAG() As Single
    Public SFINSTABALL() As Single
    Public wpgreatlev As Single 'demg
    ''' <summary>
    ''' Integer division with \ requires integral operands, so dividing an element of this array
    ''' that way needs a conversion first; the / operator on two Singles keeps the fraction and
    ''' returns a Single.
    ''' </summary>
    Public HHINC(,) As Single  'income, sets income and fiscal args
    Public wpthrconv As Single
    Public HLDIABIGT() As Single
    Public HLDIABPREV() As Single
    ''' <summary>
    ''' Int and Fix on an element of this array return Single, not Integer, so Int(HLDALY(a, b, c))
    ''' can still be stored in a Single field directly, and it still needs CInt before it can serve
    ''' as an index.
    ''' </summary>
    Public HLDALY(,,) As Single
    Public ictbroadtechighrt() As Single
    Public EDSECENRN(,) As Single
    Public gdsedm(,) As Single
    Public SANITATIONDEM(,) As Single
    Public EDYRSAG25(,) As Single
    Public terdispute(,) As Single
    Public wpterdisp As Single
    Public wppowtran2 As Single
    Public elictgov As Single
    Public elictspend As Single
    Public govregqualm() As Single
    Public THREATSENT() As Single
    Public THREATREC() As Single
    Public GDPPOT() As Single
    Public FORSAV() As Single
    Public XGOVTDEBTB() As Single
    Public XGOVTDEBTBF() As Single
    Public sfusehist As Single
    Public XPORTSTOUT() As Single
    Public XPORTFIN() As Single
    Public XIMFCREDITTOT As Single
    Public XWBSUBF() As Single
    Public xwblnrepr As Single
    Public xwblnintr As Single
    Public xwblneqr As Single
    Public INFRATELE() As Single
    Public infratelem() As Single
    Public aidsdratem() As Single
    Public aidsdrtadvr As Single
    Public carannwi As Single 'car abroad rate temp
    Public GINIFULL As Single
    Public xfdioutf As Single
    Public sfconv As Single
    Public malnconv As Single
    Public goveffconv As Single
    Public gemconv As Single
    Public democconv As Single
    Public wpmilthr As Single
    Public WEPBYEAR As Single
    Public mfprandd As Single
    Public mfpbasgr As Single
    Public NSNARAT() As Single
    Public nsnaratm() As Single
    Public ginidomr() As Single
    Public enpcoalmax() As Single
    Public aidlp() As Single
    Public EDSECENRG(,) As Single
    Public WATSAFE(,) As Single
    Public MALNCHPSH() As Single
    Public hlbmim(,) As Single
    Public elenrenict As Single
    ''' <summary>
    ''' Single.Epsilon is the smallest positive Single, about 1.4E-45; values smaller than it in
    ''' magnitude round to zero, so a product of several very small elements of this array can
    ''' underflow to exactly 0 without any error.
    ''' </summary>
    Public HLYLDWORK(,,) As Single 'fabsen GBD CHANGE
    Public POVGNDRATIO(,) As Single  '/Incomes Module/ POVGNDRATIO vector represents the aggregated ratio of male to female poverty rates (regardless of age).
    Public povagesexgeneric As Single
    Public povagesexdynamic As Single
    Public povagesexnormstatic As Single
    Public POV25PCT(,) As Single
    Public elasmincshock(,) As Single
    Public elasxincshock(,) As Single
    Public HLYLLWORK(,,) As Single 'fabsen  GBD CHANGE
    Public INFRABUDDEMNEW(,) As Single
    Public INFRABUDDEMMNT(,) As Single
    Public ictbroadcostlower As Single
    Public ictbroadcostupper As Single
    Public infraelecgencapm() As Single
    Public infraelecgenlife As Single

    Public WATWASTETREATDEM() As Single
    Public confforsw As Single 'CNFT
    Public mfpconflict As Single 'govc

    Public sfintlwaradd() As Single 'govc

    Public govriskweight() As Single
    Public INFRAROADRAI() As Single
    Public infraelecgencostlower As Single
    Public ICTBROADMOBIL() As Single
    Public ICTBROADMOBILCOST() As Single
    Public ictbroadmobilcostlower As Single
    Public sanitationcostlower As Single
    Public sanitationcostupper As Single
    Public sanitationlife As Single
    Public sanitationcostm() As Single
    Public WATWASTETREAT() As Single
    Public watwastetreatm() As Single
    Public INFRAROADUNPAVEDCOST() As Single
    Public infraroadunpavedcostlower As Single
    Public infraroadunpavedcostm() As Single
    Public infraroadunpavedcostupper As Single
    Public infraroadunpavedlife As Single
    Public WATWASTETREATCOST() As Single 'Infrastructure
    Public watwastetreatcostm() As Single 'Infrastructure
    Public watwastetreatlife As Single 'Infrastructure
    Public landirlife As Single
    Public LANDIRAREAEQUIP() As Single 'Change from LANDIRAREA name to LANDIRAREAEQUIP
    Public landirareaequipm() As Single
    Public LANDIRCOST() As Single
    Public landircostm() As Single 'holds cost factor that effects LANDIRCOST()
    Public landirareasat() As Single  'Holds potential saturation of irrigation as share of arable land
    Public ictbroadmobillife As Single
    Public ictbroadmobilcostm() As Single
    Public ictbroadmobiltecinflection As Single 'Used for complex ICT
    Public ictbroadmobiltechighrt() As Single
    Public ictbroadmobilteclowrt As Single

    Public INFRAINDICT() As Single
    Public INFRAINDTRAD() As Single
    Public INFRAINDTRADCOMPMEANI() As Single

    Public INFRAINDTRADCOMPSDI() As Single
    Public infraindtradcompwt() As Single
    Public infraindictcompwt() As Single
    Public mfpinfrindtrad As Single
    Public hdilifeminun() As Single

    Public mfpinfrindict As Single
    Public INFRATELEOLD() As Single
    Public sanitationtrgtyr() As Single
    Public ginidomm() As Single

    Public POWERHHMI() As Single
    ''' <summary>
    ''' This array and cookstovesadd on the next line are both two-dimensional but are allocated
    ''' separately; an element-by-element addition of one into the other assumes both have been
    ''' sized to matching bounds, and reads stay in range only where they overlap.
    ''' </summary>
    Public COOKSTOVES(,) As Single
    Public cookstovesadd(,) As Single

    'Community Sustainability Multipliers:

    Public edseclowrtranm(,) As Single

    ''' <summary>
    ''' The arrays grouped from here to the end of the module follow the same rules as all others:
    ''' each starts as Nothing and needs its own ReDim, and an element is 0 after allocation until
    ''' some routine writes it.
    ''' </summary>
    Public edpriintnm(,) As Single
    Public edprisurm(,) As Single
    Public edtergradm(,) As Single

    Public GOVCONLOCAL() As Single
    Public GOVEXPLOCAL() As Single
    Public edterintm(,) As Single
    Public edsecupprtranm(,) As Single
    Public hlproxdrvrrsw As Single

    Public HLCOST() As Single
    Public HLCOSTLE() As Single
    Public HLCOSTMORB(,) As Single
    Public HLCOSTMORT(,) As Single
    Public HLCOSTOTHER() As Single
    Public HLEXPEND() As Single
    Public HLEXPENDPRIV() As Single

    Public hlcostgrowthel() As Single

    Public mfpedscien As Single
    Public mfpedvoc As Single
    Public edsecupprvocadd(,) As Single
    Public edseclowrvocadd(,) As Single
    Public edterscienshradd() As Single

    Public hlcostotherrattargetconv As Single 'INPUT NO SHAPE TARGET
    Public hdiedyrsminun() As Single
    Public hdigdppcminun() As Single

    ''' <summary>
    ''' Because VB upper bounds are inclusive, code that sizes this array from a count n must use
    ''' ReDim MFPCORS(n - 1, m - 1) to get n by m elements; ReDim MFPCORS(n, m) gives (n + 1) by (m
    ''' + 1) and leaves an extra row and column of zeros.
    ''' </summary>
    Public MFPCORS(,) As Single
    Public WATDEMAND(,) As Single
    Public WASTEWATERSUPPLY(,) As Single
    Public WATERDESALINATED() As Single
    Public WATERRESFOSSIL() As Single
    Public WATERTOTALSUPPLY() As Single
    Public WATERWITHDRAWAL(,) As Single
    Public WATRESEXPLOITRENEW(,) As Single
    Public WATRESTOTALRENEW(,) As Single
    Public wastewaterportiontreated() As Single
    Public POVSHORTSEXDIFF32(,) As Single
    ''' <summary>
    ''' This rank-three field and the rank-two and rank-one fields declared next to it differ in
    ''' shape, so a value cannot be copied between them with Array.Copy without first matching the
    ''' rank; the shapes are fixed here at declaration.
    ''' </summary>
    Public POVCOUNT55(,,) As Single
    Public POVGNDRATIO55(,) As Single
    Public POVRATE55(,,) As Single
    Public POVSHORT55(,,) As Single
    Public POVSHORTSEXDIFF55(,) As Single
    Public clpccvm() As Single
    Public MFPGROWTH(,) As Single
    Public clpccvr() As Single
    Public dyadtarifffundsw As Single
    Public POVGAP32() As Single
    Public POVGAP55() As Single
    Public hlstuntchlm() As Single
    Public POPEDSECLOWR(,) As Single
    Public POPEDSECUPPR(,) As Single
    Public clpcmderm() As Single


    Public MFPGLOCOR As Single
    Public MFPPREMIUM() As Single
    Public POWER() As Single
    Public POPEDTER(,) As Single


    Public POPEDPRIINT(,) As Single
    Public POPEDPRIGRAD(,) As Single
    Public POPEDSECLOWRGRAD(,) As Single
    Public wastewatportreatreusedm() As Single
    Public waterdesalinatedgr() As Single
    Public waterdesalinatedm() As Single
    Public waterdemandm(,) As Single
    Public waterwithdrawalm(,) As Single
    Public watresexploitrenewm(,) As Single
    ''' <summary>
    ''' Dividing an element of this array by another Single that is 0 gives Infinity or NaN and
    ''' never throws, so a ratio stored here after such a division stays non-finite until
    ''' overwritten; Single.IsInfinity and Single.IsNaN tell the two cases apart.
    ''' </summary>
    Public hllongvtyalpharatio(,) As Single
    Public hllongvtybetaratio(,) As Single
    Public ifsexomodelid As Single

    Public labinformshrm() As Single
    Public labinformcoeffhhtrn As Single
    Public labinformcoefftax As Single
    Public labinformcoeffbus As Single
    Public labinformcoeffintercept As Single
    Public POWERGPI() As Single
    ''' <summary>
    ''' Probabilities or shares held in Singles keep about seven digits, so 1F - 1E-8F evaluates to
    ''' exactly 1F; differences smaller than roughly 6E-8 relative to 1 disappear in this type.
    ''' </summary>
    Public ictcybevprob(,) As Single
    Public ictcybevcost(,) As Single
    Public ICTCYBBENEFIT() As Single
    Public GDPSHADOWSHR() As Single
    Public landarablepotlow() As Single
    Public landarablepotsw As Single

    Public INCOMELTNPLLN() As Single
    Public POV15PCTNPL(,) As Single
    Public gdpshadowon As Single

    Public PROTEINPC(,) As Single
    Public GRAMSPC(,) As Single
    Public AGPMILKEGGS() As Single
    Public FMDEM(,) As Single
    Public AGLOSSPROD(,) As Single
    Public elasfd() As Single
    Public AGLOSSTRANS(,) As Single
    Public aglosstransm(,) As Single
    Public AGFISHCATCH() As Single
    Public AGLOSSCONS(,) As Single
    Public aglossprodm(,) As Single
    Public aglossconsm(,) As Single
    Public AGMVALUE(,) As Single
    Public AGXVALUE(,) As Single
    Public fishcatchm() As Single
    Public samtomalnchpsw As Single
    Public POV25PCTNPL(,) As Single
    ''' <summary>
    ''' As with every array in this module, the three commas of the declaration fix the rank but not
    ''' the bounds; the bounds come from whichever ReDim last ran against POVCOUNTNPL, and code that
    ''' reads it must take them from UBound rather than assume them.
    ''' </summary>
    Public POVCOUNTNPL(,,) As Single
    Public POVGAPNPL() As Single
    Public POVGNDRATIONPL(,) As Single
    Public POVRATENPL(,,) As Single
    Public POVSHORTNPL(,,) As Single
    Public POVSHORTSEXDIFFNPL(,) As Single

    Public povnational() As Single
    Public lvherdm() As Single

    ''' <summary>
    ''' Being a Single array, a value written here as a whole number such as 0 or 1 is stored
    ''' exactly and compares exactly with = against the same whole number; any value produced by
    ''' fractional arithmetic may not.
    ''' </summary>
    Public gdscnstsw(,) As Single
    Public ginidomcnstsw() As Single

    Public enpadd(,) As Single
    Public eninvadd() As Single

    Public AIDRECEIPT() As Single
    Public AIDDONATE() As Single
    Public CURACTNETPRI() As Single
    Public CURACTNETSEC() As Single
    Public CURACTDATABOTTOM() As Single
    Public CURACTDATATOP() As Single

    Public edprienrm(,) As Single
    Public edseclowrenrm(,) As Single
    Public edsecupprenrm(,) As Single
    Public edterenrm(,) As Single
    ''' <summary>
    ''' Assigning Nothing to this field, like Erase, drops the reference; once no variable holds the
    ''' old array, its memory can be reclaimed, and any later indexing through the field throws
    ''' NullReferenceException until it is sized again.
    ''' </summary>
    Public edprienrgrdm(,) As Single
    Public edseclowrenrgrdm(,) As Single
    Public edpridrpgrdm(,) As Single
    Public edseclowrdrpgrdm(,) As Single
    Public ennoprodsw() As Single
    Public sfintlwaralltoginidom() As Single
    Public waterhhsafetrgtyr(,) As Single
    Public sanithhmodel2sw As Single

    Public GNI() As Single
    Public UNPAIDLABOR(,) As Single
    Public INCOMELT215LN() As Single

    Public INCOMELT365LN() As Single
    Public INCOMELT685LN() As Single
    Public DEMOCPOLYARCHY() As Single
    Public democpolyarchym() As Single 'mult only

    Public democpolyarchyadd() As Single   '  used by mgmt

    Public ksm(,) As Single

    ''' <summary>
    ''' This field and the five rank-two arrays that follow it are declared alike but allocated
    ''' separately; code that treats them as a set must ReDim each one, since sizing one leaves the
    ''' rest as Nothing.
    ''' </summary>
    Public inputenerm(,) As Single
    Public inputagrim(,) As Single
    Public inputictm(,) As Single
    Public inputmanum(,) As Single
    Public inputmatem(,) As Single
    Public inputservm(,) As Single   'end community sus multipliers

    ''' <summary>
    ''' Like every one-dimensional field here, this array is Nothing until a ReDim or an assignment
    ''' gives it storage; after ReDim SFCIVILWARUCDP(n) it holds n + 1 zeros, indexed 0 through n.
    ''' </summary>
    Public SFCIVILWARUCDP() As Single
    ''' <summary>
    ''' This scalar is the last field of the module and, like the others, reads 0 until assigned; an
    ''' assignment from a Double expression needs CSng under Option Strict On.
    ''' </summary>
    Public sfcivilwarucdpsw As Single

End Module

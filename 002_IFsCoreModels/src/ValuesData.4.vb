' Rebuilds the multi-column global parameter dataframes from the database as a lazy sequence for
' the caller to enumerate. When a global rebuild is requested, it runs one stored procedure and
' routes each returned row into an in-memory frame chosen by the row's parameter name. It then
' yields every such frame with units, docs and metadata attached. Whether or not the global flag
' is set, it goes on to yield one MFP and one SSP rebuild result. On SQLite these come through a
' hook that lists the parameter names; on other providers they come from a plain exec call.
' Because the function is an iterator, no query runs until the caller enumerates, and each later
' query starts only when the caller asks for the next item.
Imports IFs.Data
Imports IFs.Data.Db
Imports Microsoft.EntityFrameworkCore

Partial Public Module ValuesData
  ''' <summary>
  ''' Global parameters (multiple columns).
  ''' </summary>
  <RebuildsVariable("etechadv")>
  <RebuildsVariable("gdsbudgetconv")>
  <RebuildsVariable("gdsbudgetprotec")>
  <RebuildsVariable("govriskweight")>
  <RebuildsVariable("hdiedslemaxun")>
  <RebuildsVariable("hdiedyrsmaxun")>
  <RebuildsVariable("hdigdppcmaxun")>
  <RebuildsVariable("hdigdppcminun")>
  <RebuildsVariable("hdilifemaxun")>
  <RebuildsVariable("hdilifeminun")>
  <RebuildsVariable("hllongvtystartage")>
  <RebuildsVariable("hlmorbtomortgthport")>
  <RebuildsVariable("hlsmokingceiling")>
  <RebuildsVariable("hlsmokingfloor")>
  <RebuildsVariable("ictcybevcost")>
  <RebuildsVariable("ictcybevprob")>
  <RebuildsVariable("infraindeleccompwt")>
  <RebuildsVariable("infraindictcompwt")>
  <RebuildsVariable("infraindictzcompwt")>
  <RebuildsVariable("infraindtradcompwt")>
  <RebuildsVariable("infraindtrancompwt")>
  <RebuildsVariable("infraindwatsancompwt")>
  <RebuildsVariable("infrainvmaintpubshrm")>
  <RebuildsVariable("infrainvnewpubshrm")>
  <RebuildsVariable("lke")>
  <RebuildsVariable("lks")>
  <RebuildsVariable("mfpleadr")>
  <RebuildsVariable("rdi")>
  <RebuildsVariable("rdinr")>
  <RebuildsVariable("techconv")>
  <RebuildsVariable("wpwghtpow")>
  <RebuildsVariable("xwbsectar")>
  Iterator Function RebuildParametersMult(context As IRebuildContext) As IEnumerable(Of IDataframe)

    ' Global frames are built only when the context asks for a global rebuild. Otherwise the
    ' function goes straight to the MFP and SSP results, so a caller that enumerates fully gets
    ' two items instead of thirty-nine (37 global frames plus the two rebuild results).
    If context.RebuildGlobal Then
      ' One frame per parameter, each named with the same string as the Pname it is filled from,
      ' so the yielded frame and the source rows share that name. Most are declared with two Short
      ' type arguments.
      Dim eevamplimp = New Dataframe(Of Short, Short)("eevamplimp")
      Dim eevtimplimp = New Dataframe(Of Short, Short)("eevtimplimp")
      Dim gechpdecline = New Dataframe(Of Short, Short)("gechpdecline")
      Dim gcprletect = New Dataframe(Of Short, Short)("gcprletect")
      Dim gcprltax = New Dataframe(Of Short, Short)("gcprltax")
      Dim genachpenal = New Dataframe(Of Short, Short)("genachpenal")
      Dim gexpt = New Dataframe(Of Short, Short)("gexpt")
      Dim ginv = New Dataframe(Of Short, Short)("ginv")
      Dim glev = New Dataframe(Of Short, Short)("glev")
      Dim ifatdistcoastwt = New Dataframe(Of Short, Short)("ifatdistcoastwt")
      Dim ifatdisteqwt = New Dataframe(Of Short, Short)("ifatdisteqwt")
      Dim ifatdistrivwt = New Dataframe(Of Short, Short)("ifatdistrivwt")
      Dim iffatdistfishwt = New Dataframe(Of Short, Short)("iffatdistfishwt")
      ' These four, and maxhdchangerate below, are declared with a leading Int32 type argument and
      ' receive an extra Infr or Hd value from their rows in the loop.
      Dim infraindageelec = New Dataframe(Of Int32, Short, Short)("infraindageelec")
      Dim infraindageict = New Dataframe(Of Int32, Short, Short)("infraindageict")
      Dim infraindagetrad = New Dataframe(Of Int32, Short, Short)("infraindagetrad")
      Dim infraindagewatsan = New Dataframe(Of Int32, Short, Short)("infraindagewatsan")
      Dim lfpmupgrrt = New Dataframe(Of Short, Short)("lfpmupgrrt")
      Dim maxbarrdev = New Dataframe(Of Short, Short)("maxbarrdev")
      Dim maxbarrnothreat = New Dataframe(Of Short, Short)("maxbarrnothreat")
      Dim maxbarrthreat = New Dataframe(Of Short, Short)("maxbarrthreat")
      Dim maxhdchangerate = New Dataframe(Of Int32, Short, Short)("maxhdchangerate")
      Dim nlevratsubamk = New Dataframe(Of Short, Short)("nlevratsubamk")
      Dim nlevratsubmedhi = New Dataframe(Of Short, Short)("nlevratsubmedhi")
      Dim nlevratsubmedlo = New Dataframe(Of Short, Short)("nlevratsubmedlo")
      Dim nlevratsubnoafpl = New Dataframe(Of Short, Short)("nlevratsubnoafpl")
      Dim nlevratsubsah = New Dataframe(Of Short, Short)("nlevratsubsah")
      Dim nlevratsubstapl = New Dataframe(Of Short, Short)("nlevratsubstapl")
      Dim nlevratsubstate = New Dataframe(Of Short, Short)("nlevratsubstate")
      Dim nlevratsubwhitefr = New Dataframe(Of Short, Short)("nlevratsubwhitefr")
      Dim popmigoutgrrate = New Dataframe(Of Short, Short)("popmigoutgrrate")
      Dim prdepvotemax = New Dataframe(Of Short, Short)("prdepvotemax")
      Dim prdepvotemin = New Dataframe(Of Short, Short)("prdepvotemin")
      Dim ruleqlw = New Dataframe(Of Short, Short)("ruleqlw")
      Dim rulequp = New Dataframe(Of Short, Short)("rulequp")
      Dim tecadvchpdecline = New Dataframe(Of Short, Short)("tecadvchpdecline")
      Dim tecavglaborprodmax = New Dataframe(Of Short, Short)("tecavglaborprodmax")

      ' The cast to IFsContext exposes the GlobalParametersMultHist set that the raw query runs
      ' against. DirectCast throws InvalidCastException on a connection of any other type, so such
      ' a rebuild fails here before any frame is yielded.
      Dim context2 As IFsContext = DirectCast(context.Connection, IFsContext)
      ' Logged before the query is issued, so this message marks the start of the wait on the
      ' stored procedure.
      context.Logger.Info($"RebuildParametersMult (global): Fetching records.")
      ' The procedure returns rows for every parameter in one result set. AsEnumerable moves the
      ' rest of the work into memory, because EF Core cannot compose further query operators over
      ' an exec statement.
      For Each r In context2.GlobalParametersMultHist.FromSqlRaw("exec RebuildParametersMultConst").AsEnumerable
        ' Rows are routed by Pname. A name with no matching Case is dropped without error, so a
        ' new parameter from the procedure needs a frame, a Case and a Yield before it appears in
        ' the output.
        Select Case r.Pname
          ' Most parameters pass Time and Geo2 ahead of Value; for example, a row with Pname gexpt
          ' goes into the gexpt frame with those two values and its Value.
          Case "eevamplimp" : eevamplimp.Add(r.Time, r.Geo2, r.Value)
          Case "eevtimplimp" : eevtimplimp.Add(r.Time, r.Geo2, r.Value)
          Case "gechpdecline" : gechpdecline.Add(r.Time, r.Geo2, r.Value)
          Case "gcprletect" : gcprletect.Add(r.Time, r.Geo2, r.Value)
          Case "gcprltax" : gcprltax.Add(r.Time, r.Geo2, r.Value)
          Case "genachpenal" : genachpenal.Add(r.Time, r.Geo2, r.Value)
          Case "gexpt" : gexpt.Add(r.Time, r.Geo2, r.Value)
          Case "ginv" : ginv.Add(r.Time, r.Geo2, r.Value)
          Case "glev" : glev.Add(r.Time, r.Geo2, r.Value)
          Case "ifatdistcoastwt" : ifatdistcoastwt.Add(r.Time, r.Geo2, r.Value)
          Case "ifatdisteqwt" : ifatdisteqwt.Add(r.Time, r.Geo2, r.Value)
          Case "ifatdistrivwt" : ifatdistrivwt.Add(r.Time, r.Geo2, r.Value)
          Case "iffatdistfishwt" : iffatdistfishwt.Add(r.Time, r.Geo2, r.Value)
          ' Infrastructure-age rows pass the extra Infr column between Time and Geo2, matching the
          ' three-argument frames declared for them.
          Case "infraindageelec" : infraindageelec.Add(r.Time, r.Infr, r.Geo2, r.Value)
          Case "infraindageict" : infraindageict.Add(r.Time, r.Infr, r.Geo2, r.Value)
          Case "infraindagetrad" : infraindagetrad.Add(r.Time, r.Infr, r.Geo2, r.Value)
          Case "infraindagewatsan" : infraindagewatsan.Add(r.Time, r.Infr, r.Geo2, r.Value)
          ' These rows pass Lfp ahead of Time and Geo2.
          Case "lfpmupgrrt" : lfpmupgrrt.Add(r.Lfp, r.Time, r.Geo2, r.Value)
          Case "maxbarrdev" : maxbarrdev.Add(r.Lfp, r.Time, r.Geo2, r.Value)
          Case "maxbarrnothreat" : maxbarrnothreat.Add(r.Lfp, r.Time, r.Geo2, r.Value)
          Case "maxbarrthreat" : maxbarrthreat.Add(r.Time, r.Geo2, r.Value)
          ' maxhdchangerate puts Hd first, ahead of Time and Geo2, matching its three-argument
          ' declaration.
          Case "maxhdchangerate" : maxhdchangerate.Add(r.Hd, r.Time, r.Geo2, r.Value)
          ' The nlevratsub group, like prdepvotemax, prdepvotemin and tecadvchpdecline below,
          ' passes only Time and Value; no Geo2 column is read from these rows.
          Case "nlevratsubamk" : nlevratsubamk.Add(r.Time, r.Value)
          Case "nlevratsubmedhi" : nlevratsubmedhi.Add(r.Time, r.Value)
          Case "nlevratsubmedlo" : nlevratsubmedlo.Add(r.Time, r.Value)
          Case "nlevratsubnoafpl" : nlevratsubnoafpl.Add(r.Time, r.Value)
          Case "nlevratsubsah" : nlevratsubsah.Add(r.Time, r.Value)
          Case "nlevratsubstapl" : nlevratsubstapl.Add(r.Time, r.Value)
          Case "nlevratsubstate" : nlevratsubstate.Add(r.Time, r.Value)
          Case "nlevratsubwhitefr" : nlevratsubwhitefr.Add(r.Time, r.Value)
          Case "popmigoutgrrate" : popmigoutgrrate.Add(r.Time, r.Geo2, r.Value)
          Case "prdepvotemax" : prdepvotemax.Add(r.Time, r.Value)
          Case "prdepvotemin" : prdepvotemin.Add(r.Time, r.Value)
          Case "ruleqlw" : ruleqlw.Add(r.Time, r.Geo2, r.Value)
          Case "rulequp" : rulequp.Add(r.Time, r.Geo2, r.Value)
          Case "tecadvchpdecline" : tecadvchpdecline.Add(r.Time, r.Value)
          Case "tecavglaborprodmax" : tecavglaborprodmax.Add(r.Time, r.Geo2, r.Value)
        End Select
      Next
      ' Yielding starts only after the whole result set has been read, so every frame is complete
      ' when the caller sees it. A frame whose name never appeared in the result is still yielded,
      ' just empty.
      context.Logger.Info($"RebuildParametersMult (global): Yielding results.")
      ' Each frame goes through AddUnits, AddDocs and WithMetadata in a chain before it is
      ' yielded. The first WithMetadata argument is a short label that need not equal the unit
      ' text, as with percent against percentage below.
      Yield eevamplimp.AddUnits("index").AddDocs("index").WithMetadata("index", "", "")
      Yield eevtimplimp.AddUnits("index").AddDocs("index").WithMetadata("index", "", "")
      Yield gechpdecline.AddUnits("value").AddDocs("value").WithMetadata("value", "", "")
      Yield gcprletect.AddUnits("percent").AddDocs("percent").WithMetadata("percentage", "", "")
      Yield gcprltax.AddUnits("percent").AddDocs("percent").WithMetadata("percentage", "", "")
      Yield genachpenal.AddUnits("percent").AddDocs("percent").WithMetadata("percentage", "", "")
      Yield gexpt.AddUnits("percent").AddDocs("percent").WithMetadata("percentage", "", "")
      Yield ginv.AddUnits("percent").AddDocs("percent").WithMetadata("percentage", "", "")
      Yield glev.AddUnits("percent").AddDocs("percent").WithMetadata("percentage", "", "")
      Yield ifatdistcoastwt.AddUnits("length").AddDocs("length").WithMetadata("length", "", "")
      Yield ifatdisteqwt.AddUnits("distance").AddDocs("distance").WithMetadata("distance", "", "")
      Yield ifatdistrivwt.AddUnits("length").AddDocs("length").WithMetadata("length", "", "")
      Yield iffatdistfishwt.AddUnits("length").AddDocs("length").WithMetadata("length", "", "")
      Yield infraindageelec.AddUnits("value").AddDocs("value").WithMetadata("value", "", "")
      Yield infraindageict.AddUnits("value").AddDocs("value").WithMetadata("value", "", "")
      Yield infraindagetrad.AddUnits("value").AddDocs("value").WithMetadata("value", "", "")
      Yield infraindagewatsan.AddUnits("value").AddDocs("value").WithMetadata("value", "", "")
      Yield lfpmupgrrt.AddUnits("percent").AddDocs("percent").WithMetadata("percentage", "", "")
      Yield maxbarrdev.AddUnits("index").AddDocs("index").WithMetadata("index", "", "")
      Yield maxbarrnothreat.AddUnits("index").AddDocs("index").WithMetadata("index", "", "")
      Yield maxbarrthreat.AddUnits("index").AddDocs("index").WithMetadata("index", "", "")
      Yield maxhdchangerate.AddUnits("rate").AddDocs("rate").WithMetadata("rate", "", "")
      ' The per-head frames pass US$ per head as units and docs, while the metadata label is the
      ' compact USperhead.
      Yield nlevratsubamk.AddUnits("US$ per head").AddDocs("US$ per head").WithMetadata("USperhead", "", "")
      Yield nlevratsubmedhi.AddUnits("US$ per head").AddDocs("US$ per head").WithMetadata("USperhead", "", "")
      Yield nlevratsubmedlo.AddUnits("US$ per head").AddDocs("US$ per head").WithMetadata("USperhead", "", "")
      Yield nlevratsubnoafpl.AddUnits("US$ per head").AddDocs("US$ per head").WithMetadata("USperhead", "", "")
      Yield nlevratsubsah.AddUnits("US$ per head").AddDocs("US$ per head").WithMetadata("USperhead", "", "")
      Yield nlevratsubstapl.AddUnits("US$ per head").AddDocs("US$ per head").WithMetadata("USperhead", "", "")
      Yield nlevratsubstate.AddUnits("US$ per head").AddDocs("US$ per head").WithMetadata("USperhead", "", "")
      Yield nlevratsubwhitefr.AddUnits("US$ per head").AddDocs("US$ per head").WithMetadata("USperhead", "", "")
      Yield popmigoutgrrate.AddUnits("percent").AddDocs("percent").WithMetadata("percentage", "", "")
      Yield prdepvotemax.AddUnits("percent").AddDocs("percent").WithMetadata("percentage", "", "")
      Yield prdepvotemin.AddUnits("percent").AddDocs("percent").WithMetadata("percentage", "", "")
      Yield ruleqlw.AddUnits("index").AddDocs("index").WithMetadata("index", "", "")
      Yield rulequp.AddUnits("index").AddDocs("index").WithMetadata("index", "", "")
      ' Only these last two pass AddUnits a string that differs from the AddDocs text; every frame
      ' above passes the same string to both.
      Yield tecadvchpdecline.AddUnits("year period^-1").AddDocs("index").WithMetadata("index", "", "")
      Yield tecavglaborprodmax.AddUnits("US$/(year period)").AddDocs("index").WithMetadata("index", "", "")
    End If

    ' Until we find a cross-database solution for dynamic SQL, this is the tradeoff.
    If TypeOf context.Connection Is SqliteContext Then
      ' On SQLite the MFP rebuild uses the typed FromSqlRaw overload with the procedure name
      ' instead of an exec statement, and the hook is given each parameter name along with
      ' IFsScenMFP. The names repeat the 37 global frames in the same order, so adding a parameter
      ' means editing this list and the SSP list as well as the global block.
      Yield Rebuild(context).FromSqlRaw(Of Short, Short)("RebuildParametersMultMFP", Sub(hook)
                                                                                       hook.Write("IFsScenMFP", "eevamplimp")
                                                                                       hook.Write("IFsScenMFP", "eevtimplimp")
                                                                                       hook.Write("IFsScenMFP", "gechpdecline")
                                                                                       hook.Write("IFsScenMFP", "gcprletect")
                                                                                       hook.Write("IFsScenMFP", "gcprltax")
                                                                                       hook.Write("IFsScenMFP", "genachpenal")
                                                                                       hook.Write("IFsScenMFP", "gexpt")
                                                                                       hook.Write("IFsScenMFP", "ginv")
                                                                                       hook.Write("IFsScenMFP", "glev")
                                                                                       hook.Write("IFsScenMFP", "ifatdistcoastwt")
                                                                                       hook.Write("IFsScenMFP", "ifatdisteqwt")
                                                                                       hook.Write("IFsScenMFP", "ifatdistrivwt")
                                                                                       hook.Write("IFsScenMFP", "iffatdistfishwt")
                                                                                       hook.Write("IFsScenMFP", "infraindageelec")
                                                                                       hook.Write("IFsScenMFP", "infraindageict")
                                                                                       hook.Write("IFsScenMFP", "infraindagetrad")
                                                                                       hook.Write("IFsScenMFP", "infraindagewatsan")
                                                                                       hook.Write("IFsScenMFP", "lfpmupgrrt")
                                                                                       hook.Write("IFsScenMFP", "maxbarrdev")
                                                                                       hook.Write("IFsScenMFP", "maxbarrnothreat")
                                                                                       hook.Write("IFsScenMFP", "maxbarrthreat")
                                                                                       hook.Write("IFsScenMFP", "maxhdchangerate")
                                                                                       hook.Write("IFsScenMFP", "nlevratsubamk")
                                                                                       hook.Write("IFsScenMFP", "nlevratsubmedhi")
                                                                                       hook.Write("IFsScenMFP", "nlevratsubmedlo")
                                                                                       hook.Write("IFsScenMFP", "nlevratsubnoafpl")
                                                                                       hook.Write("IFsScenMFP", "nlevratsubsah")
                                                                                       hook.Write("IFsScenMFP", "nlevratsubstapl")
                                                                                       hook.Write("IFsScenMFP", "nlevratsubstate")
                                                                                       hook.Write("IFsScenMFP", "nlevratsubwhitefr")
                                                                                       hook.Write("IFsScenMFP", "popmigoutgrrate")
                                                                                       hook.Write("IFsScenMFP", "prdepvotemax")
                                                                                       hook.Write("IFsScenMFP", "prdepvotemin")
                                                                                       hook.Write("IFsScenMFP", "ruleqlw")
                                                                                       hook.Write("IFsScenMFP", "rulequp")
                                                                                       hook.Write("IFsScenMFP", "tecadvchpdecline")
                                                                                       hook.Write("IFsScenMFP", "tecavglaborprodmax")
                                                                                     End Sub)
    Else
      ' Other providers get a plain exec statement and no hook, so this code passes no parameter
      ' names on that path.
      Yield Rebuild(context).FromSqlRaw("exec RebuildParametersMultMFP")
    End If

    ' The SSP rebuild follows the same provider split. It runs only after the caller has taken the
    ' MFP result, because each Yield suspends the iterator until the next item is requested.
    If TypeOf context.Connection Is SqliteContext Then
      ' This hook lists the same calls as the MFP branch above, in the same order.
      Yield Rebuild(context).FromSqlRaw(Of Short, Short)("RebuildParametersMultSSP", Sub(hook)
                                                                                       hook.Write("IFsScenMFP", "eevamplimp")
                                                                                       hook.Write("IFsScenMFP", "eevtimplimp")
                                                                                       hook.Write("IFsScenMFP", "gechpdecline")
                                                                                       hook.Write("IFsScenMFP", "gcprletect")
                                                                                       hook.Write("IFsScenMFP", "gcprltax")
                                                                                       hook.Write("IFsScenMFP", "genachpenal")
                                                                                       hook.Write("IFsScenMFP", "gexpt")
                                                                                       hook.Write("IFsScenMFP", "ginv")
                                                                                       hook.Write("IFsScenMFP", "glev")
                                                                                       hook.Write("IFsScenMFP", "ifatdistcoastwt")
                                                                                       hook.Write("IFsScenMFP", "ifatdisteqwt")
                                                                                       hook.Write("IFsScenMFP", "ifatdistrivwt")
                                                                                       hook.Write("IFsScenMFP", "iffatdistfishwt")
                                                                                       hook.Write("IFsScenMFP", "infraindageelec")
                                                                                       hook.Write("IFsScenMFP", "infraindageict")
                                                                                       hook.Write("IFsScenMFP", "infraindagetrad")
                                                                                       hook.Write("IFsScenMFP", "infraindagewatsan")
                                                                                       hook.Write("IFsScenMFP", "lfpmupgrrt")
                                                                                       hook.Write("IFsScenMFP", "maxbarrdev")
                                                                                       hook.Write("IFsScenMFP", "maxbarrnothreat")
                                                                                       hook.Write("IFsScenMFP", "maxbarrthreat")
                                                                                       hook.Write("IFsScenMFP", "maxhdchangerate")
                                                                                       hook.Write("IFsScenMFP", "nlevratsubamk")
                                                                                       hook.Write("IFsScenMFP", "nlevratsubmedhi")
                                                                                       hook.Write("IFsScenMFP", "nlevratsubmedlo")
                                                                                       hook.Write("IFsScenMFP", "nlevratsubnoafpl")
                                                                                       hook.Write("IFsScenMFP", "nlevratsubsah")
                                                                                       hook.Write("IFsScenMFP", "nlevratsubstapl")
                                                                                       hook.Write("IFsScenMFP", "nlevratsubstate")
                                                                                       hook.Write("IFsScenMFP", "nlevratsubwhitefr")
                                                                                       hook.Write("IFsScenMFP", "popmigoutgrrate")
                                                                                       hook.Write("IFsScenMFP", "prdepvotemax")
                                                                                       hook.Write("IFsScenMFP", "prdepvotemin")
                                                                                       hook.Write("IFsScenMFP", "ruleqlw")
                                                                                       hook.Write("IFsScenMFP", "rulequp")
                                                                                       hook.Write("IFsScenMFP", "tecadvchpdecline")
                                                                                       hook.Write("IFsScenMFP", "tecavglaborprodmax")
                                                                                     End Sub)
    Else
      ' As with MFP, the non-SQLite path sends a bare exec statement with no hook, and this is the
      ' final item the iterator produces.
      Yield Rebuild(context).FromSqlRaw("exec RebuildParametersMultSSP")
    End If
  End Function
End Module

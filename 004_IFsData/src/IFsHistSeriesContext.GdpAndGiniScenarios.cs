/*
 * A partial EF Core context declares dozens of typed table sets for forecast and historical
 * series. The GDP and GiniRao forecasts are split into separate entity types by SSP and RCP
 * suffix, then come poverty-gap and income-below series and a few single series. Each member is a
 * protected virtual DbSet whose property name equals its entity type name, so every series has its
 * own entity type rather than sharing one table keyed by scenario. The properties hold no logic
 * and share no state beyond the context instance that owns them. Nothing here is public, so
 * queries reach these sets only through members of this class or of a derived class.
 */
using Microsoft.EntityFrameworkCore;

namespace IFs.Data;

internal partial class IFsHistSeriesContext : DbContext
{
    /// <summary>
    /// The GDP2017 Rev23 group has four sets, for SSP2 through SSP5 only, with no SSP1 entry. Code
    /// that walks SSP1 to SSP5 for this series will find nothing to map SSP1 to. Each property here
    /// is an auto-implemented getter and setter, so EF Core can assign the set when the context is
    /// created, and a subclass can override it because it is virtual.
    /// </summary>
    protected virtual DbSet<SeriesForecastGDP2017PCPPPIIASASSP2Rev23> SeriesForecastGDP2017PCPPPIIASASSP2Rev23 { get; set; }

    /// <summary>
    /// By EF Core convention the DbSet property name becomes the default table name. Renaming any
    /// property in this file can therefore change the table it maps to unless the model
    /// configuration names the table explicitly.
    /// </summary>
    protected virtual DbSet<SeriesForecastGDP2017PCPPPIIASASSP3Rev23> SeriesForecastGDP2017PCPPPIIASASSP3Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2017PCPPPIIASASSP4Rev23> SeriesForecastGDP2017PCPPPIIASASSP4Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2017PCPPPIIASASSP5Rev23> SeriesForecastGDP2017PCPPPIIASASSP5Rev23 { get; set; }

    /// <summary>
    /// The GDP2011 IIASA group covers all five SSP numbers, one set each, with no RCP part in the
    /// name. These five are distinct types from the GDP2017 Rev23 sets above, so a query must name
    /// the exact type it wants.
    /// </summary>
    protected virtual DbSet<SeriesForecastGDP2011PCPPPIIASASSP1> SeriesForecastGDP2011PCPPPIIASASSP1 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPIIASASSP2> SeriesForecastGDP2011PCPPPIIASASSP2 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPIIASASSP3> SeriesForecastGDP2011PCPPPIIASASSP3 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPIIASASSP4> SeriesForecastGDP2011PCPPPIIASASSP4 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPIIASASSP5> SeriesForecastGDP2011PCPPPIIASASSP5 { get; set; }

    /// <summary>
    /// The Hall-suffixed GiniRao sets form a full grid of 20 types: SSP1 to SSP5, each paired with
    /// RCP26, RCP45, RCP60 and RCP85 in that order. For example, SSP3 with RCP60 is
    /// SeriesForecastGiniRaoSSP3RCP60Hall. No lookup from an (SSP, RCP) pair to a set exists here,
    /// so that choice has to be spelled out case by case wherever it is made.
    /// </summary>
    protected virtual DbSet<SeriesForecastGiniRaoSSP1RCP26Hall> SeriesForecastGiniRaoSSP1RCP26Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP1RCP45Hall> SeriesForecastGiniRaoSSP1RCP45Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP1RCP60Hall> SeriesForecastGiniRaoSSP1RCP60Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP1RCP85Hall> SeriesForecastGiniRaoSSP1RCP85Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2RCP26Hall> SeriesForecastGiniRaoSSP2RCP26Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2RCP45Hall> SeriesForecastGiniRaoSSP2RCP45Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2RCP60Hall> SeriesForecastGiniRaoSSP2RCP60Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2RCP85Hall> SeriesForecastGiniRaoSSP2RCP85Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3RCP26Hall> SeriesForecastGiniRaoSSP3RCP26Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3RCP45Hall> SeriesForecastGiniRaoSSP3RCP45Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3RCP60Hall> SeriesForecastGiniRaoSSP3RCP60Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3RCP85Hall> SeriesForecastGiniRaoSSP3RCP85Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4RCP26Hall> SeriesForecastGiniRaoSSP4RCP26Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4RCP45Hall> SeriesForecastGiniRaoSSP4RCP45Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4RCP60Hall> SeriesForecastGiniRaoSSP4RCP60Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4RCP85Hall> SeriesForecastGiniRaoSSP4RCP85Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5RCP26Hall> SeriesForecastGiniRaoSSP5RCP26Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5RCP45Hall> SeriesForecastGiniRaoSSP5RCP45Hall { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5RCP60Hall> SeriesForecastGiniRaoSSP5RCP60Hall { get; set; }

    /// <summary>
    /// This closes the Hall grid at SSP5 with RCP85, the twentieth entry.
    /// </summary>
    protected virtual DbSet<SeriesForecastGiniRaoSSP5RCP85Hall> SeriesForecastGiniRaoSSP5RCP85Hall { get; set; }

    /// <summary>
    /// The Das group repeats the Hall grid's 5 by 4 shape and SSP-major, RCP-minor ordering, so the
    /// two groups line up entry for entry. Adding another RCP value would mean adding five
    /// properties to every such grid.
    /// </summary>
    protected virtual DbSet<SeriesForecastGiniRaoSSP1RCP26Das> SeriesForecastGiniRaoSSP1RCP26Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP1RCP45Das> SeriesForecastGiniRaoSSP1RCP45Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP1RCP60Das> SeriesForecastGiniRaoSSP1RCP60Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP1RCP85Das> SeriesForecastGiniRaoSSP1RCP85Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2RCP26Das> SeriesForecastGiniRaoSSP2RCP26Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2RCP45Das> SeriesForecastGiniRaoSSP2RCP45Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2RCP60Das> SeriesForecastGiniRaoSSP2RCP60Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2RCP85Das> SeriesForecastGiniRaoSSP2RCP85Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3RCP26Das> SeriesForecastGiniRaoSSP3RCP26Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3RCP45Das> SeriesForecastGiniRaoSSP3RCP45Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3RCP60Das> SeriesForecastGiniRaoSSP3RCP60Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3RCP85Das> SeriesForecastGiniRaoSSP3RCP85Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4RCP26Das> SeriesForecastGiniRaoSSP4RCP26Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4RCP45Das> SeriesForecastGiniRaoSSP4RCP45Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4RCP60Das> SeriesForecastGiniRaoSSP4RCP60Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4RCP85Das> SeriesForecastGiniRaoSSP4RCP85Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5RCP26Das> SeriesForecastGiniRaoSSP5RCP26Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5RCP45Das> SeriesForecastGiniRaoSSP5RCP45Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5RCP60Das> SeriesForecastGiniRaoSSP5RCP60Das { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5RCP85Das> SeriesForecastGiniRaoSSP5RCP85Das { get; set; }

    /// <summary>
    /// The TP-suffixed GDP2011 OECD sets use the same 20-entry SSP-major, RCP-minor ordering. Every
    /// (SSP, RCP) pair present in the Hall, Das and Pag grids has a GDP set with the same pair
    /// here.
    /// </summary>
    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP1RCP26TP> SeriesForecastGDP2011PCPPPOECDSSP1RCP26TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP1RCP45TP> SeriesForecastGDP2011PCPPPOECDSSP1RCP45TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP1RCP60TP> SeriesForecastGDP2011PCPPPOECDSSP1RCP60TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP1RCP85TP> SeriesForecastGDP2011PCPPPOECDSSP1RCP85TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP2RCP26TP> SeriesForecastGDP2011PCPPPOECDSSP2RCP26TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP2RCP45TP> SeriesForecastGDP2011PCPPPOECDSSP2RCP45TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP2RCP60TP> SeriesForecastGDP2011PCPPPOECDSSP2RCP60TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP2RCP85TP> SeriesForecastGDP2011PCPPPOECDSSP2RCP85TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP3RCP26TP> SeriesForecastGDP2011PCPPPOECDSSP3RCP26TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP3RCP45TP> SeriesForecastGDP2011PCPPPOECDSSP3RCP45TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP3RCP60TP> SeriesForecastGDP2011PCPPPOECDSSP3RCP60TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP3RCP85TP> SeriesForecastGDP2011PCPPPOECDSSP3RCP85TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP4RCP26TP> SeriesForecastGDP2011PCPPPOECDSSP4RCP26TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP4RCP45TP> SeriesForecastGDP2011PCPPPOECDSSP4RCP45TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP4RCP60TP> SeriesForecastGDP2011PCPPPOECDSSP4RCP60TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP4RCP85TP> SeriesForecastGDP2011PCPPPOECDSSP4RCP85TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP5RCP26TP> SeriesForecastGDP2011PCPPPOECDSSP5RCP26TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP5RCP45TP> SeriesForecastGDP2011PCPPPOECDSSP5RCP45TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP5RCP60TP> SeriesForecastGDP2011PCPPPOECDSSP5RCP60TP { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP5RCP85TP> SeriesForecastGDP2011PCPPPOECDSSP5RCP85TP { get; set; }

    /// <summary>
    /// The Pag group is the third full 5 by 4 GiniRao grid. Together with Hall and Das it gives
    /// three Gini sets for every (SSP, RCP) pair, told apart only by suffix.
    /// </summary>
    protected virtual DbSet<SeriesForecastGiniRaoSSP1RCP26Pag> SeriesForecastGiniRaoSSP1RCP26Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP1RCP45Pag> SeriesForecastGiniRaoSSP1RCP45Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP1RCP60Pag> SeriesForecastGiniRaoSSP1RCP60Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP1RCP85Pag> SeriesForecastGiniRaoSSP1RCP85Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2RCP26Pag> SeriesForecastGiniRaoSSP2RCP26Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2RCP45Pag> SeriesForecastGiniRaoSSP2RCP45Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2RCP60Pag> SeriesForecastGiniRaoSSP2RCP60Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2RCP85Pag> SeriesForecastGiniRaoSSP2RCP85Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3RCP26Pag> SeriesForecastGiniRaoSSP3RCP26Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3RCP45Pag> SeriesForecastGiniRaoSSP3RCP45Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3RCP60Pag> SeriesForecastGiniRaoSSP3RCP60Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3RCP85Pag> SeriesForecastGiniRaoSSP3RCP85Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4RCP26Pag> SeriesForecastGiniRaoSSP4RCP26Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4RCP45Pag> SeriesForecastGiniRaoSSP4RCP45Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4RCP60Pag> SeriesForecastGiniRaoSSP4RCP60Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4RCP85Pag> SeriesForecastGiniRaoSSP4RCP85Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5RCP26Pag> SeriesForecastGiniRaoSSP5RCP26Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5RCP45Pag> SeriesForecastGiniRaoSSP5RCP45Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5RCP60Pag> SeriesForecastGiniRaoSSP5RCP60Pag { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5RCP85Pag> SeriesForecastGiniRaoSSP5RCP85Pag { get; set; }

    /// <summary>
    /// The poverty-gap, income-below and income-below PIP sets each come in three variants named by
    /// the same tokens, 2D15c, 3D65c and 6D85c. A token added or changed in one group has to be
    /// carried into the other two to keep all nine lined up.
    /// </summary>
    protected virtual DbSet<SeriesPovGap2D15cperDay> SeriesPovGap2D15cperDay { get; set; }

    protected virtual DbSet<SeriesPovGap3D65cperDay> SeriesPovGap3D65cperDay { get; set; }

    protected virtual DbSet<SeriesPovGap6D85cperDay> SeriesPovGap6D85cperDay { get; set; }

    /// <summary>
    /// The IncBelow names drop the cperDay ending that the PovGap names carry, so the two groups
    /// differ by more than their prefix.
    /// </summary>
    protected virtual DbSet<SeriesIncBelow2D15c> SeriesIncBelow2D15c { get; set; }

    protected virtual DbSet<SeriesIncBelow3D65c> SeriesIncBelow3D65c { get; set; }

    protected virtual DbSet<SeriesIncBelow6D85c> SeriesIncBelow6D85c { get; set; }

    /// <summary>
    /// The PIP variants reuse the three IncBelow tokens but are their own entity types, giving each
    /// token two income-below sets to choose from.
    /// </summary>
    protected virtual DbSet<SeriesIncBelow2D15cPIP> SeriesIncBelow2D15cPIP { get; set; }

    protected virtual DbSet<SeriesIncBelow3D65cPIP> SeriesIncBelow3D65cPIP { get; set; }

    protected virtual DbSet<SeriesIncBelow6D85cPIP> SeriesIncBelow6D85cPIP { get; set; }

    /// <summary>
    /// This is a single temperature-change set with the FLAT suffix, and it has no SSP or RCP
    /// variants.
    /// </summary>
    protected virtual DbSet<SeriesForecastEnvTempChgFLAT> SeriesForecastEnvTempChgFLAT { get; set; }

    /// <summary>
    /// The next 40 properties hold unsuffixed GDP2011 OECD and GiniRao sets, one of each for all 20
    /// (SSP, RCP) pairs. They are distinct types from the TP-suffixed and Hall, Das or Pag ones.
    /// The SSP blocks run from 5 down to 1, and within each block RCP runs from 85 down to 26. GDP
    /// and Gini alternate which comes first, so find a member by name, not by position; the order
    /// has no effect on EF Core.
    /// </summary>
    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP5RCP85> SeriesForecastGDP2011PCPPPOECDSSP5RCP85 { get; set; }

    /// <summary>
    /// This Gini set has the same SSP and RCP as the GDP set on the line above. For example,
    /// SeriesForecastGiniRaoSSP5RCP85 pairs with SeriesForecastGDP2011PCPPPOECDSSP5RCP85.
    /// </summary>
    protected virtual DbSet<SeriesForecastGiniRaoSSP5RCP85> SeriesForecastGiniRaoSSP5RCP85 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5RCP60> SeriesForecastGiniRaoSSP5RCP60 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP5RCP60> SeriesForecastGDP2011PCPPPOECDSSP5RCP60 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5RCP45> SeriesForecastGiniRaoSSP5RCP45 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP5RCP45> SeriesForecastGDP2011PCPPPOECDSSP5RCP45 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP5RCP26> SeriesForecastGDP2011PCPPPOECDSSP5RCP26 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5RCP26> SeriesForecastGiniRaoSSP5RCP26 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP4RCP85> SeriesForecastGDP2011PCPPPOECDSSP4RCP85 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4RCP85> SeriesForecastGiniRaoSSP4RCP85 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4RCP60> SeriesForecastGiniRaoSSP4RCP60 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP4RCP60> SeriesForecastGDP2011PCPPPOECDSSP4RCP60 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4RCP45> SeriesForecastGiniRaoSSP4RCP45 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP4RCP45> SeriesForecastGDP2011PCPPPOECDSSP4RCP45 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP4RCP26> SeriesForecastGDP2011PCPPPOECDSSP4RCP26 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4RCP26> SeriesForecastGiniRaoSSP4RCP26 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3RCP85> SeriesForecastGiniRaoSSP3RCP85 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP3RCP85> SeriesForecastGDP2011PCPPPOECDSSP3RCP85 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3RCP60> SeriesForecastGiniRaoSSP3RCP60 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP3RCP60> SeriesForecastGDP2011PCPPPOECDSSP3RCP60 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3RCP45> SeriesForecastGiniRaoSSP3RCP45 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP3RCP45> SeriesForecastGDP2011PCPPPOECDSSP3RCP45 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3RCP26> SeriesForecastGiniRaoSSP3RCP26 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP3RCP26> SeriesForecastGDP2011PCPPPOECDSSP3RCP26 { get; set; }

    /// <summary>
    /// In the SSP2 block, GDP comes before Gini for RCP85 and RCP60, while Gini comes first for
    /// RCP45 and RCP26. This shows why position cannot be used to find the partner of a set.
    /// </summary>
    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP2RCP85> SeriesForecastGDP2011PCPPPOECDSSP2RCP85 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2RCP85> SeriesForecastGiniRaoSSP2RCP85 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP2RCP60> SeriesForecastGDP2011PCPPPOECDSSP2RCP60 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2RCP60> SeriesForecastGiniRaoSSP2RCP60 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2RCP45> SeriesForecastGiniRaoSSP2RCP45 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP2RCP45> SeriesForecastGDP2011PCPPPOECDSSP2RCP45 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2RCP26> SeriesForecastGiniRaoSSP2RCP26 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP2RCP26> SeriesForecastGDP2011PCPPPOECDSSP2RCP26 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP1RCP85> SeriesForecastGiniRaoSSP1RCP85 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP1RCP85> SeriesForecastGDP2011PCPPPOECDSSP1RCP85 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP1RCP60> SeriesForecastGiniRaoSSP1RCP60 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP1RCP60> SeriesForecastGDP2011PCPPPOECDSSP1RCP60 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP1RCP45> SeriesForecastGiniRaoSSP1RCP45 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP1RCP45> SeriesForecastGDP2011PCPPPOECDSSP1RCP45 { get; set; }

    protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP1RCP26> SeriesForecastGDP2011PCPPPOECDSSP1RCP26 { get; set; }

    /// <summary>
    /// This is the last of the 40 and closes the SSP1 block with RCP26, paired with the SSP1 RCP26
    /// GDP set just above it.
    /// </summary>
    protected virtual DbSet<SeriesForecastGiniRaoSSP1RCP26> SeriesForecastGiniRaoSSP1RCP26 { get; set; }

    /// <summary>
    /// Four single series follow with no scenario grid. Each of these sets maps exactly one entity
    /// type.
    /// </summary>
    protected virtual DbSet<SeriesAIDRecGNIOECD> SeriesAIDRecGNIOECD { get; set; }

    /// <summary>
    /// Payments and receipts are separate entity types, so any figure combining them needs a query
    /// that reads both sets.
    /// </summary>
    protected virtual DbSet<SeriesXIncSecPaymentsGDP> SeriesXIncSecPaymentsGDP { get; set; }

    protected virtual DbSet<SeriesXIncSecReceiptsGDP> SeriesXIncSecReceiptsGDP { get; set; }

    protected virtual DbSet<SeriesMilExpendStock> SeriesMilExpendStock { get; set; }

    /// <summary>
    /// The file ends with three SSP1-only GiniRao sets: the plain SSP1 series and two ConflictAdj
    /// variants. No other SSP number has ConflictAdj sets in this file.
    /// </summary>
    protected virtual DbSet<SeriesForecastGiniRaoSSP1> SeriesForecastGiniRaoSSP1 { get; set; }

    /// <summary>
    /// The ConflictAdj and ConflictAdjHi sets are distinct types from SeriesForecastGiniRaoSSP1 and
    /// from each other, so each is queried on its own.
    /// </summary>
    protected virtual DbSet<SeriesForecastGiniRaoSSP1ConflictAdj> SeriesForecastGiniRaoSSP1ConflictAdj { get; set; }

    /// <summary>
    /// Placement does not matter to EF Core, but keeping the property name equal to the type name,
    /// as every member here does, keeps the default table-name convention working for any set added
    /// after this one.
    /// </summary>
    protected virtual DbSet<SeriesForecastGiniRaoSSP1ConflictAdjHi> SeriesForecastGiniRaoSSP1ConflictAdjHi { get; set; }
}

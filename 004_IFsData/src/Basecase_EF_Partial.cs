using Microsoft.EntityFrameworkCore;
using System;

namespace IFs.Data {
    using System.ComponentModel.DataAnnotations.Schema;
    using Subcontext;

    [Table("pop_base_case")]
    [Index("TimeId", "RegionId", Name = "IDX_Pop")]
    internal partial class PopBasecase { }

    [Table("fer_base_case")]
    [Index("TimeId", "RegionId", Name = "IDX_Fer")]
    internal partial class FerBasecase { }

    [Table("mor_base_case")]
    [Index("TimeId", "RegionId", Name = "IDX_Mor")]
    internal partial class MorBasecase { }

    [Table("mor_det_base_case")]
    [Index("TimeId", "RegionId", Name = "IDX_MorDet")]
    internal partial class MorDetBaseCase { }

    [Table("morb_det_base_case")]
    [Index("TimeId", "RegionId", Name = "IDX_MorbDet")]
    internal partial class MorbDetBaseCase { }

    [Table("mor_det_factors")]
    [Index("RegionId", Name = "IDX_MorFactor")]
    internal partial class MorDetFactors { }

    [Table("mor_det_norm_factors")]
    internal partial class MorDetNormFactors { }

    [Table("StuntingByAge")]
    internal partial class StuntingByAge { }

    [Table("EdnGradsBaseCase")]
    [Index("TimeId", "RegionId", Name = "IDX_EdnGradsBaseCase")]
    internal partial class EdnGradsBaseCase { }

    [Table("EdnYears25BaseCase")]
    [Index("TimeId", "RegionId", Name = "IDX_EdnYears25BaseCase")]
    internal partial class EdnYears25BaseCase { }

    [Table("EdnYears15BaseCase")]
    [Index("TimeId", "RegionId", Name = "IDX_EdnYears15BaseCase")]
    internal partial class EdnYears15BaseCase { }

    [Table("HLPROXIMATEDRIVERS")]
    [Index("Year", "Region", Name = "IDX_HLPROXIMATEDRIVERS")]
    internal partial class HLPROXIMATEDRIVERS { }

    namespace Subcontext { 

        [Table("time_bucket")]
        public partial class TimeBucket { }

        [Table("region_bucket")]
        public partial class RegionBucket { }

        [Table("cohort_bucket")]
        public partial class CohortBucket { }

        [Table("gender_bucket")]
        public partial class GenderBucket { }
    }
}

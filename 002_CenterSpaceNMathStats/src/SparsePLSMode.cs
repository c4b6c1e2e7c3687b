using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
   /// <summary>
   /// Type of Sparse Partial Least Squares calculation to perform.
   /// </summary>
   public enum SparsePLSMode
   {
      /// <summary>
      /// Result of factorization will be scores that maximize regression criterion.
      /// </summary>
      Regression,

      /// <summary>
      /// Result of factorization will be scores that maximize canonical correlation.
      /// </summary>
      Canonical
   }
}

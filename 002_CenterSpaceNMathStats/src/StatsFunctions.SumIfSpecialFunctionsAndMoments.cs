namespace CenterSpace.NMath.Stats
{
#region Using directives

using System;
using CenterSpace.NMath.Core;

#endregion

/// <summary>
/// Statistics functions.
/// </summary>
public partial class StatsFunctions : NMathFunctions
{

#region Generalized sum functions

  /// <summary>
  /// Compute sum(sum[i]), where <c>function(data[i])</c> is <c>true</c>.
  /// </summary>
  /// <param name="data">The array to evaluate.</param>
  /// <param name="function">The condition to evaluate.</param>
  /// <param name="sum">The values to sum.</param>
  /// <returns>sum(sum[i]), where function(data[i]) is true.</returns>
  /// <exception cref="MismatchedSizeException"> Thrown if the lengths
  /// of data and sum are not equal.</exception>
  public static int SumIf( int [] data, Func<int, bool> function, int [] sum )
  {
    // Every loop below indexes sum with positions taken from data, so the lengths must match
    // before any element is read. Empty arrays pass this check and give 0.
    if (data.Length != sum.Length)
      throw new MismatchedSizeException(StatsStrings.IfParmsMustBeSameSize);

    int s = 0; // sum        
    for (int i = 0; i < data.Length; i++)
    {
      // The predicate sees only data; sum[i] is added whatever its value, so duplicates in data
      // are each counted.
      if ( function(data[i]) )
      {
        s += sum[i]; 
      }
    }
    
    return s;
  }

  /// <summary>
  /// Compute sum(sum[i]), where <c>function(data[i])</c> is <c>true</c>.
  /// </summary>
  /// <param name="data">The array to evaluate.</param>
  /// <param name="function">The condition to evaluate.</param>
  /// <param name="sum">The values to sum.</param>
  /// <returns>sum(sum[i]), where function(data[i]) is true.</returns>
  /// <exception cref="MismatchedSizeException"> Thrown if the lengths
  /// of data and sum are not equal.</exception>
  public static double SumIf(int[] data, Func<int, bool> function, double[] sum)
  {
    if (data.Length != sum.Length)
      throw new MismatchedSizeException(StatsStrings.IfParmsMustBeSameSize);

    double s = 0; // sum        
    for (int i = 0; i < data.Length; i++)
    {
      if (function(data[i]))
      {
        s += sum[i];
      }
    }

    return s;
  }
  
  /// <summary>
  /// Compute sum(sum[i]), where <c>function(data[i])</c> is <c>true</c>. 
  /// </summary>
  /// <param name="data">The data frame column to evaluate.</param>
  /// <param name="function">The condition to evaluate.</param>
  /// <param name="sum">The data frame column to sum.</param>
  /// <remarks>
  /// If <c>data</c> or <c>sum</c> is an nonnumeric data frame column, an 
  /// exception is thrown when a value in the column cannot be 
  /// converted to a double.
  /// </remarks>
  /// <returns>sum(sum[i]), where function(data[i]) is true.</returns>
  /// <exception cref="MismatchedSizeException"> Thrown if the lengths
  /// of data and sum are not equal.</exception>
  public static double SumIf( IDFColumn data, Func<double, bool> function, IDFColumn sum ) 
  {
    // Counts must match because each branch reads both columns at the same index i.
    if (data.Count != sum.Count)
      throw new MismatchedSizeException(StatsStrings.IfParmsMustBeSameSize);

    double s = 0.0;

    // The column kinds are tested so numeric and integer columns are read by their typed indexers
    // with no conversion. Only the generic path goes through ConvertToDouble and can raise
    // FormatException.
    if (data is DFNumericColumn)
    {
      DFNumericColumn dataColumn = (DFNumericColumn)data;
      
      if (sum is DFNumericColumn)
      {
        DFNumericColumn sumColumn = (DFNumericColumn)sum;

        for (int i = 0; i < dataColumn.Count; ++i) 
          if ( function.Invoke( dataColumn[i] ) ) s+= sumColumn[i];
      }
      else if (sum is DFIntColumn)
      {
        DFIntColumn sumColumn = (DFIntColumn)sum;

        for (int i = 0; i < dataColumn.Count; ++i) 
          if ( function.Invoke( dataColumn[i] ) ) s+= sumColumn[i];
      }
      else
      {
        // A FormatException here can only come from converting a cell of sum. It is rethrown as
        // DataConversionException so callers see one exception type for bad cells.
        try 
        {
          for (int i = 0; i < dataColumn.Count; ++i) 
            if ( function.Invoke( dataColumn[i] ) ) 
              s += ConvertToDouble( sum[ i ] ); 
        }
        catch (FormatException e)
        {
          throw new DataConversionException(
            StatsStrings.SumIfFormatException, DoubleType, e );
        }
      }
    }
    else if (data is DFIntColumn)
    {
      DFIntColumn dataColumn = (DFIntColumn)data;
      
      if (sum is DFNumericColumn)
      {
        DFNumericColumn sumColumn = (DFNumericColumn)sum;

        for (int i = 0; i < dataColumn.Count; ++i) 
          if ( function.Invoke( dataColumn[i] ) ) s+= sumColumn[i];
      }
      else if (sum is DFIntColumn)
      {
        DFIntColumn sumColumn = (DFIntColumn)sum;

        for (int i = 0; i < dataColumn.Count; ++i) 
          if ( function.Invoke( dataColumn[i] ) ) s+= sumColumn[i];
      }
      else
      {
        try 
        {
          for (int i = 0; i < dataColumn.Count; ++i) 
            if ( function.Invoke( dataColumn[i] ) ) 
              s += ConvertToDouble( sum[ i ] ); 
        }
        catch (FormatException e)
        {
          throw new DataConversionException(
            StatsStrings.SumIfFormatException, DoubleType, e );
        }
      }
    }
    else // data is a nonnumeric column
    {
      // Every cell of data is converted before the predicate is called, so one cell that cannot be
      // converted stops the whole sum, even where the predicate would have been false.
      try
      {
        if (sum is DFNumericColumn)
        {
          DFNumericColumn sumColumn = (DFNumericColumn)sum;

          for (int i = 0; i < sumColumn.Count; ++i) 
            if ( function.Invoke( ConvertToDouble( data[ i ] ) ) ) 
              s+= sumColumn[i];
        }
        else if (sum is DFIntColumn)
        {
          DFIntColumn sumColumn = (DFIntColumn)sum;

          for (int i = 0; i < sumColumn.Count; ++i) 
            if ( function.Invoke( ConvertToDouble( data[ i ] ) ) ) 
              s+= sumColumn[i];
        }
        else  // sum is a string column
        {
          for (int i = 0; i < data.Count; ++i) 
            if ( function.Invoke( ConvertToDouble( data[ i ] ) ) ) 
              s += ConvertToDouble( sum[ i ] ); 
        }
      }
      catch (FormatException e)
      {
        throw new DataConversionException(
          StatsStrings.SumIfFormatException, DoubleType, e );
      }
    } 

    return s;
  }
  
  /// <summary>
  /// Compute sum(sum[i]), where <c>function(data[i])</c> is <c>true</c>.
  /// </summary>
  /// <param name="data">The integer valued data frame column to evaluate.</param>
  /// <param name="function">The condition to evaluate.</param>
  /// <param name="sum">The data frame column with entries to sum.</param>
  /// <remarks>
  /// If <c>data</c> or <c>sum</c> is an nonnumeric data frame column, an 
  /// exception is thrown when a value in the column cannot be 
  /// converted.
  /// </remarks>
  /// <returns>sum(sum[i]), where function(data[i]) is true.</returns>
  /// <exception cref="MismatchedSizeException"> Thrown if the lengths
  /// of data and sum are not equal.</exception>
  public static double SumIf(IDFColumn data, Func<int, bool> function, IDFColumn sum) 
  {
    // This overload takes an integer predicate, so only an integer column is read directly. Any
    // other kind of data column, including a numeric one, is converted cell by cell with
    // ConvertToInt.
    if (data.Count != sum.Count)
      throw new MismatchedSizeException(StatsStrings.IfParmsMustBeSameSize);

    double s = 0.0;

    if (data is DFIntColumn)
    {
      DFIntColumn dataColumn = (DFIntColumn)data;
      
      if (sum is DFNumericColumn)
      {
        DFNumericColumn sumColumn = (DFNumericColumn)sum;

        for (int i = 0; i < dataColumn.Count; ++i) 
          if ( function.Invoke( dataColumn[i] ) ) s+= sumColumn[i];
      }
      else if (sum is DFIntColumn)
      {
        DFIntColumn sumColumn = (DFIntColumn)sum;

        for (int i = 0; i < dataColumn.Count; ++i) 
          if ( function.Invoke( dataColumn[i] ) ) s+= sumColumn[i];
      }
      else
      {
        try 
        {
          for (int i = 0; i < dataColumn.Count; ++i) 
            if ( function.Invoke( dataColumn[i] ) ) 
              s += ConvertToDouble( sum[ i ] ); 
        }
        catch (FormatException e)
        {
          throw new DataConversionException(
            StatsStrings.SumIfFormatException, DoubleType, e );
        }
      }
    }
    else // data is a nonnumeric column
    {
      try
      {
        // Each conversion of data has its own catch so its failure is reported against IntType.
        // The outer catch then only receives failures from converting cells of sum, which are
        // reported against DoubleType.
        int datai;
        if (sum is DFNumericColumn)
        {
          DFNumericColumn sumColumn = (DFNumericColumn)sum;

          for (int i = 0; i < sumColumn.Count; ++i)
          {
            // This conversion comes before the predicate, so a bad cell throws even when its row
            // would not be summed.
            try { datai = ConvertToInt(data[i]); }
            catch (FormatException e)
            {
              throw new DataConversionException(
                StatsStrings.SumIfFormatException, IntType, e);
            }

            if (function.Invoke(datai))
              s += sumColumn[i];
          }
        }
        else if (sum is DFIntColumn)
        {
          DFIntColumn sumColumn = (DFIntColumn)sum;

          for (int i = 0; i < sumColumn.Count; ++i)
          {
            try { datai = ConvertToInt(data[i]); }
            catch (FormatException e)
            {
              throw new DataConversionException(
                StatsStrings.SumIfFormatException, IntType, e);
            }

            if (function.Invoke(datai)) 
              s+= sumColumn[i];
          }
        }
        else  // sum is a string column
        {
          for (int i = 0; i < data.Count; ++i)
          {
            try { datai = ConvertToInt(data[i]); }
            catch (FormatException e)
            {
              throw new DataConversionException(
                StatsStrings.SumIfFormatException, IntType, e);
            }

            if (function.Invoke(datai))
              s += ConvertToDouble(sum[i]);
          }
        }
      }
      catch (FormatException e)
      {
        throw new DataConversionException(
          StatsStrings.SumIfFormatException, DoubleType, e );
      }
    } 

    return s;
  }
  
#endregion // Generalized sum functions

#region Generalized NaN sum functions

  /// <summary>
  /// Compute sum(sum[i]), where <c>function(data[i])</c> is <c>true</c> and data[i] is not NaN.
  /// </summary>
  /// <param name="data">The array to evaluate.</param>
  /// <param name="function">The condition to evaluate.</param>
  /// <param name="sum">The values to sum.</param>
  /// <returns>sum(sum[i]), where function(data[i]) is true and data[i] is not NaN.</returns>
  /// <exception cref="MismatchedSizeException"> Thrown if the lengths
  /// of data and sum are not equal.</exception>
  public static double NaNSumIf( DoubleVector data, Func<double, bool> function, DoubleVector sum )
  {
    if (data.Length != sum.Length)
      throw new MismatchedSizeException(StatsStrings.IfParmsMustBeSameSize);

    double s = 0; // sum        
    for (int i = 0; i < data.Length; i++)
    {
      // The NaN test comes first and && short-circuits, so the predicate is never called with NaN.
      // Only data is tested; a NaN in sum[i] still enters the total and makes the result NaN.
      if ( !double.IsNaN( data[i] ) && function(data[i]) )
      {
        s += sum[i]; 
      }
    }
    
    return s;
  }

  /// <summary>
  /// Compute sum(sum[i]), where <c>function(data[i])</c> is <c>true</c> and data[i] is not NaN.
  /// </summary>
  /// <param name="data">The array to evaluate.</param>
  /// <param name="function">The condition to evaluate.</param>
  /// <param name="sum">The values to sum.</param>
  /// <returns>sum(sum[i]), where function(data[i]) is true and data[i] is not NaN.</returns>
  /// <exception cref="MismatchedSizeException"> Thrown if the lengths
  /// of data and sum are not equal.</exception>
  public static double NaNSumIf(double[] data, Func<double, bool> function, double[] sum)
  {
    if (data.Length != sum.Length)
      throw new MismatchedSizeException(StatsStrings.IfParmsMustBeSameSize);

    double s = 0; // sum        
    for (int i = 0; i < data.Length; i++)
    {
      // Same short-circuit order as the DoubleVector overload: function never receives NaN.
      if ( !double.IsNaN(data[i]) && function(data[i]) )
        s += sum[i];
    }

    return s;
  }
  
  /// <summary>
  /// Compute sum(sum[i]), where <c>function(data[i])</c> is <c>true</c> and data[i] is not NaN.
  /// </summary>
  /// <param name="data">The data frame column to evaluate.</param>
  /// <param name="function">The condition to evaluate.</param>
  /// <param name="sum">The data frame column to sum.</param>
  /// <remarks>
  /// If <c>data</c> or <c>sum</c> is an nonnumeric data frame column, an 
  /// exception is thrown when a value in the column cannot be 
  /// converted to a double. Missing values are also excluded from the sum. 
  /// </remarks>
  /// <returns>sum(sum[i]), where function(data[i]) is true and data[i] is not NaN.</returns>
  /// <exception cref="MismatchedSizeException"> Thrown if the lengths
  /// of data and sum are not equal.</exception>
  public static double NaNSumIf( IDFColumn data, Func<double, bool> function, IDFColumn sum ) 
  {
    if (data.Count != sum.Count)
      throw new MismatchedSizeException(StatsStrings.IfParmsMustBeSameSize);

    double s = 0.0;

    if (data is DFNumericColumn)
    {
      DFNumericColumn dataColumn = (DFNumericColumn)data;
      
      if (sum is DFNumericColumn)
      {
        DFNumericColumn sumColumn = (DFNumericColumn)sum;

        // IsMissing is checked before the indexer value reaches the predicate, so missing cells
        // never reach function.
        for (int i = 0; i < dataColumn.Count; ++i) 
          if ( !dataColumn.IsMissing( i ) && function.Invoke( dataColumn[i] ) ) 
            s += sumColumn[i];
      }
      else if (sum is DFIntColumn)
      {
        DFIntColumn sumColumn = (DFIntColumn)sum;

        for (int i = 0; i < dataColumn.Count; ++i) 
          if ( !dataColumn.IsMissing( i ) && function.Invoke( dataColumn[i] ) ) 
            s += sumColumn[i];
      }
      else
      {
        try 
        {
          for (int i = 0; i < dataColumn.Count; ++i) 
            if ( !data.IsMissing( i ) && function.Invoke( dataColumn[i] ) ) 
              s += ConvertToDouble( sum[ i ] ); 
        }
        catch (FormatException e)
        {
          throw new DataConversionException(
            StatsStrings.NaNSumIfFormatException, DoubleType, e );
        }
      }
    }
    else if (data is DFIntColumn) // data is DFIntColumn
    {
      DFIntColumn dataColumn = (DFIntColumn)data;
      
      if (sum is DFNumericColumn)
      {
        DFNumericColumn sumColumn = (DFNumericColumn)sum;

        for (int i = 0; i < dataColumn.Count; ++i) 
          if ( !dataColumn.IsMissing( i ) && function.Invoke( dataColumn[i] ) ) 
            s += sumColumn[i];
      }
      else if (sum is DFIntColumn)
      {
        DFIntColumn sumColumn = (DFIntColumn)sum;

        for (int i = 0; i < dataColumn.Count; ++i) 
          if ( !dataColumn.IsMissing( i ) && function.Invoke( dataColumn[i] ) ) 
            s += sumColumn[i];
      }
      else
      {
        try 
        {
          for (int i = 0; i < dataColumn.Count; ++i) 
            if ( !data.IsMissing( i ) && function.Invoke( dataColumn[i] ) ) 
              s += ConvertToDouble( sum[ i ] ); 
        }
        catch (FormatException e)
        {
          throw new DataConversionException(
            StatsStrings.NaNSumIfFormatException, DoubleType, e );
        }
      }
    }
    else // data is a nonnumeric column
    {
      try
      {
        if (sum is DFNumericColumn)
        {
          DFNumericColumn sumColumn = (DFNumericColumn)sum;

          for (int i = 0; i < sumColumn.Count; ++i) 
          {
            // The missing check comes before ConvertToDouble. This keeps missing cells from being
            // converted, so they cannot raise a FormatException.
            if ( !data.IsMissing( i ) && 
                 function.Invoke( ConvertToDouble( data[ i ] ) ) ) 
              s += sumColumn[ i ];
          }
        }
        else if (sum is DFIntColumn)
        {
          DFIntColumn sumColumn = (DFIntColumn)sum;

          for (int i = 0; i < sumColumn.Count; ++i) 
          {
            if ( !data.IsMissing( i ) && 
                 function.Invoke( ConvertToDouble( data[ i ] ) ) ) 
              s += sumColumn[ i ];
          }
        }
        else  // sum is a string column
        {
          for (int i = 0; i < data.Count; ++i) 
          {
            if ( !data.IsMissing( i ) && 
                 function.Invoke( ConvertToDouble( data[ i ] ) ) ) 
              s+= ConvertToDouble( sum[ i ] );
          }
        }
      }
      catch (FormatException e)
      {
        throw new DataConversionException(
          StatsStrings.NaNSumIfFormatException, DoubleType, e );
      }
    } 

    return s;
  }
  
  /// <summary>
  /// Compute sum(sum[i]), where <c>function(data[i])</c> is <c>true</c> and data[i] is not NaN.
  /// </summary>
  /// <param name="data">The integer valued data frame column to evaluate.</param>
  /// <param name="function">The condition to evaluate.</param>
  /// <param name="sum">The data frame column with entries to sum.</param>
  /// <remarks>
  /// If <c>data</c> or <c>sum</c> is an nonnumeric data frame column, an 
  /// exception is thrown when a value in the column cannot be 
  /// converted.
  /// </remarks>
  /// <returns>sum(sum[i]), where function(data[i]) is true and data[i] is not NaN.</returns>
  /// <exception cref="MismatchedSizeException"> Thrown if the lengths
  /// of data and sum are not equal.</exception>
  public static double NaNSumIf(IDFColumn data, Func<int, bool> function, IDFColumn sum) 
  {
    if (data.Count != sum.Count)
      throw new MismatchedSizeException(StatsStrings.IfParmsMustBeSameSize);

    double s = 0.0;

    if (data is DFIntColumn)
    {
      DFIntColumn dataColumn = (DFIntColumn)data;
      
      if (sum is DFNumericColumn)
      {
        DFNumericColumn sumColumn = (DFNumericColumn)sum;

        for (int i = 0; i < dataColumn.Count; ++i) 
          if ( !dataColumn.IsMissing( i ) && function.Invoke( dataColumn[i] ) ) 
            s += sumColumn[i];
      }
      else if (sum is DFIntColumn)
      {
        DFIntColumn sumColumn = (DFIntColumn)sum;

        for (int i = 0; i < dataColumn.Count; ++i) 
          if ( !dataColumn.IsMissing( i ) && function.Invoke( dataColumn[i] ) ) 
            s += sumColumn[i];
      }
      else
      {
        try 
        {
          for (int i = 0; i < dataColumn.Count; ++i) 
            if ( !data.IsMissing( i ) && function.Invoke( dataColumn[i] ) ) 
              s += ConvertToDouble( sum[ i ] ); 
        }
        catch (FormatException e)
        {
          throw new DataConversionException(
            StatsStrings.NaNSumIfFormatException, DoubleType, e );
        }
      }
    }
    else // data is a nonnumeric column
    {
      try
      {
        int datai;
        if (sum is DFNumericColumn)
        {
          DFNumericColumn sumColumn = (DFNumericColumn)sum;

          for (int i = 0; i < sumColumn.Count; ++i)
          {
            // Missing cells are skipped before ConvertToInt, so they are never converted and never
            // raise a conversion error.
            if (data.IsMissing(i)) continue;
            try { datai = ConvertToInt(data[i]); }
            catch (FormatException e)
            {
              throw new DataConversionException(
                StatsStrings.NaNSumIfFormatException, IntType, e);
            }

            if (function.Invoke(datai))
              s += sumColumn[i];
          }
        }
        else if (sum is DFIntColumn)
        {
          DFIntColumn sumColumn = (DFIntColumn)sum;

          for (int i = 0; i < sumColumn.Count; ++i) 
          {
            if (data.IsMissing(i)) continue;
            try { datai = ConvertToInt(data[i]); }
            catch (FormatException e)
            {
              throw new DataConversionException(
                StatsStrings.NaNSumIfFormatException, IntType, e);
            }

            if (function.Invoke(datai))
              s += sumColumn[i];
          }
        }
        else  // sum is a string column
        {
          for (int i = 0; i < data.Count; ++i)
          {
            if (data.IsMissing(i)) continue;
            try { datai = ConvertToInt(data[i]); }
            catch (FormatException e)
            {
              throw new DataConversionException(
                StatsStrings.NaNSumIfFormatException, IntType, e);
            }

            if (function.Invoke(datai))
              s += ConvertToDouble(sum[i]);
          }
        }
      }
      catch (FormatException e)
      {
        throw new DataConversionException(
          StatsStrings.NaNSumIfFormatException, DoubleType, e );
      }
    } 

    return s;
  }
  
#endregion // Generalized NaN sum functions


  #region Incomplete beta and gamma functions

  //---------------------------------------------------------------------------
  // Implementation notes:
  
  // The incomplete beta function is the integral
  //
  // B(a, b, x) = int_0^x u^(a-1) (1-u)^(b-1) du
  //
  // evaluated with the continued fraction method from "Numerical Recipes in C"
  // by Press, et al.
  
  //---------------------------------------------------------------------------

#pragma warning disable 618  // Ignore obsolete warning  


  /// <summary>
  /// Incomplete Beta function.  
  /// </summary>
  /// <remarks>
  /// <para>
  /// The incomplete beta function is the integral
  /// </para>
  /// <para>
  /// <c>B(a,b,x) = int_0^x u^(a-1) (1-u)^(b-1) du</c>
  /// </para>
  /// </remarks>
  /// <exception cref="InvalidArgumentException">     
  /// <list type="bullet">
  /// <item>Thrown if the value of x is less than 0.0 or greater than 1.0.</item>
  /// </list>
  /// </exception>
  /// <returns><c>IncompleteBeta(a,b,x)</c> is returned.</returns>
  [Obsolete("Instead use SpecialFunctions.IncompleteBeta()")]
  public static double IncompleteBeta(double a, double b, double x)
  {
    // The NaN test is needed because NaN fails both range comparisons and would otherwise get
    // through.
    if (x < 0.0 || x > 1.0 || Double.IsNaN(x))
      throw new InvalidArgumentException(StatsStrings.xMustBeInRange + x + ").");

    double pre;

    // At x = 0 or x = 1 one of the logarithms would be log(0). The prefactor is set to 0 instead,
    // so the result is 0 at x = 0 and 1 at x = 1, given positive a and b.
    if (x != 0.0 && x != 1.0)
      pre = Math.Exp(
              SpecialFunctions.GammaLn(a + b) -
              SpecialFunctions.GammaLn(a) -
              SpecialFunctions.GammaLn(b) +
              a * Math.Log(x) +
              b * Math.Log(1.0 - x)
            );
    else
      pre = 0.0;
    
    // the continued fraction converges fastest on this side of the
    // mean, so use the symmetry relation otherwise
    if (x < (a + 1.0) / (a + b + 2.0))
      return pre * ContinuedFractionBeta(a, b, x) / a;
    else
      return 1.0 - pre * ContinuedFractionBeta(b, a, 1.0 - x) / b;
  }

#pragma warning restore 618  // Ignore obsolete warning  

  /// <summary>
  /// Evaluates the continued fraction for the incomplete beta function by the modified Lentz
  /// method. h is the running convergent, and c and d are the forward ratios.
  /// </summary>
  private static double
  ContinuedFractionBeta (double a, double b, double x)
  {
    int n, n2;
    double aa, c, d, del, h;
    const int MaxIterations = 100000;
    const double TinyNumber = 1.0e-07;
    const double Epsi = 1e-15;

    double qab = a + b;
    double qap = a + 1.0;
    double qam = a - 1.0;

    // modified Lentz's method
    c = 1.0;
    d = 1.0 - qab * x / qap;

    // Any denominator near zero is replaced by TinyNumber so the reciprocal stays finite and the
    // iteration can go on.
    if (Math.Abs (d) < TinyNumber)
      d = TinyNumber;

    d = 1.0 / d;

    h = d;

    // Each pass applies one even and one odd coefficient. Only the odd step's del is tested for
    // convergence.
    for (n = 1; n <= MaxIterations; n++)
    {
      n2 = 2 * n;

      // even step of the recurrence
      aa = n * (b - n) * x / ((qam + n2) * (a + n2));

      d = 1.0 + aa * d;
      if (Math.Abs (d) < TinyNumber)
        d = TinyNumber;

      c = 1.0 + aa / c;
      if (Math.Abs (c) < TinyNumber)
        c = TinyNumber;

      d = 1.0 / d;
      h *= d * c;

      // odd step of the recurrence
      aa = - (a + n) * (qab + n) * x / ((a + n2) * (qap + n2));

      d = 1.0 + aa * d;
      if (Math.Abs (d) < TinyNumber)
        d = TinyNumber;

      c = 1.0 + aa / c;
      if (Math.Abs (c) < TinyNumber)
        c = TinyNumber;

      d = 1.0 / d;
      del = d * c;
      h *= del;

      // The loop stops when the last factor changes h by less than Epsi in relative terms.
      if (Math.Abs (del - 1.0) < Epsi)
        break;
    }

    // Throws if the iterations run out without meeting the Epsi test.
    if (n >= MaxIterations)
      throw new NMathException(
        StatsStrings.ContinuedFractionComputationFailure + MaxIterations.ToString() +
        StatsStrings.ContinuedFractionIterations ); 

    return h;
  }

  /// <summary>
  /// Beta function.  
  /// </summary>
  /// <remarks>
  /// <para>
  /// The beta function is the integral
  /// </para>
  /// <para>
  /// <c>B(z,w) = int_0^1 u^(z-1) (1-u)^(w-1) du where z > 0.0 and w > 0.0.</c>
  /// </para>
  /// </remarks>
  /// <returns><c>Beta(z,w)</c> is returned.</returns>
  [Obsolete("Instead use SpecialFunctions.Beta()")]
  public static double Beta(double z, double w)
  {
    // B(z,w) = Gamma(z) Gamma(w) / Gamma(z+w), formed from log-gamma values to avoid overflow. For
    // example, z = 2, w = 3 gives 1*2/24 = 1/12.
    return Math.Exp(
        SpecialFunctions.GammaLn(z) + 
        SpecialFunctions.GammaLn(w) - 
        SpecialFunctions.GammaLn(z + w)
      );
  }

  /// <summary>
  /// Incomplete Gamma function.  
  /// </summary>
  /// <remarks>
  /// <para>
  /// The incomplete gamma function is the integral
  /// </para>
  /// <para>
  /// <c>P(a,x) = int_0^x exp(-u) u^(a-1) du where a > 0.0 and x >= 0.0.</c>
  /// </para>
  /// </remarks>
  /// <exception cref="InvalidArgumentException">     
  /// <list type="bullet">
  /// <item>Thrown if x is less than 0.0.</item>
  /// <item>Thrown if a is less than or equal to 0.</item>
  /// </list>
  /// </exception>
  /// <returns><c>IncompleteGamma(a,x)</c> is returned.</returns>
  [Obsolete("Instead use SpecialFunctions.IncompleteGamma()")]
  public static double IncompleteGamma(double a, double x)
  {
    return IncompleteGamma(a, x, false);
  }

  /// <summary>
  /// Complement of Incomplete Gamma function.  
  /// </summary>
  /// <remarks>
  /// <para>
  /// <c>IncompleteGammaComplement(a,x) = 1 - IncompleteGamma(a,x) where a > 0.0 
  /// and x >= 0.0.</c>
  /// </para>
  /// </remarks>
  /// <exception cref="InvalidArgumentException">     
  /// <list type="bullet">
  /// <item>Thrown if x is less than 0.0.</item>
  /// <item>Thrown if a is less than or equal to 0.</item>
  /// </list>
  /// </exception>
  /// <returns><c>IncompleteGammaComplement(a,x)</c> is returned.</returns>
  [Obsolete("Instead use SpecialFunctions.IncompleteGammaComplement()")]
  public static double IncompleteGammaComplement(double a, double x)
  {
    return IncompleteGamma(a, x, true);
  }

  /// <summary>
  /// Incomplete Gamma function.  
  /// </summary>
  /// <remarks>
  /// <para>
  /// The incomplete gamma function is the integral
  /// </para>
  /// <para>
  /// <c>P(a,x) = int_0^x exp(-u) u^(a-1) du where a > 0.0 and x >= 0.0.</c>
  /// </para>
  /// <para>
  /// <c>IncompleteGamma(a,x,complement)</c> returns the incomplete gamma 
  /// integral if <c>complement</c> is <c>false</c> and the complement of the 
  /// incomplete gamma function if <c>complement</c> is <c>true</c>.
  /// </para>
  /// </remarks>
  /// <exception cref="InvalidArgumentException">     
  /// <list type="bullet">
  /// <item>Thrown if x is less than 0.</item>
  /// <item>Thrown if a is less than or equal to 0.</item>
  /// </list>
  /// </exception>
  /// <returns><c>IncompleteGamma(a,x,complement)</c> is returned.</returns>
  [Obsolete("Instead use SpecialFunctions.IncompleteGamma()")]
  public static double IncompleteGamma(double a, double x, bool complement)
  {
    // The checks cover negative x and nonpositive a. A NaN argument fails both comparisons and is
    // not rejected here.
    if (x < 0 || a <= 0 )
    {
      throw new InvalidArgumentException(StatsStrings.InvalidArgumentGamma);
    }

    double complementError, gammaValue, LogGammaValue;

    // The series converges quickly for x < a+1 and gives P. The continued fraction converges
    // quickly above that and gives Q = 1 - P. Each branch returns its own value or one minus it,
    // depending on complement.
    if (x < a + 1.0) // choose series or continued fraction per Numerical Recipes
    {
      GammaSeries(out gammaValue, a, x, out LogGammaValue);
      if ( !complement ) 
      {        
        return gammaValue;
      }      
      else
      {        
        return 1.0 - gammaValue;
      }
    }
    else
    {
      GammaContinuedFraction(out complementError, a, x, out LogGammaValue);
      if ( !complement ) 
      {        
        return 1.0 - complementError;        
      }
      else
      {        
        return complementError;
      }
    }
  }

  /// <summary>
  /// Computes Q(a,x), the upper regularized gamma, by a Lentz continued fraction. It is reached
  /// only when x &gt;= a+1, so x &gt; 0 and log(x) is defined.
  /// </summary>
  private static void GammaContinuedFraction(out double result, double a, double x, out double LogGammaValue)
  {
    LogGammaValue = SpecialFunctions.GammaLn(a);

    double H; double b, del, C, D; int i;

    // Continued fraction - Numerical Recipes
    b = x + 1.0 - a;
    // C starts very large so that the first an/C is close to zero, as the Lentz start requires.
    C = 1.0E+20;
    D = 1.0 / b;
    H = D;
    for (i = 1; i <= 100000; i++)
    {
      double an = -i*(i - a);
      b = b + 2.0;
      
      D = an*D + b;
      // Denominators near zero are clamped to 1e-20 so the reciprocals stay finite.
      if (Math.Abs(D) < 1.0E-20) D = 1.0E-20;
      
      C = b + an/C;
      if (Math.Abs(C) < 1.0E-20) C = 1.0E-20;
      
      D = 1.0/D;

      del = D*C;
      H = H*del;

      if (Math.Abs(del - 1.0) < Epsilon) break;
    }
    
    // i exceeds the limit only when the loop ran to the end without breaking.
    if (i > 100000)
    {
      throw new NMathException(
        StatsStrings.NoConvergenceOfContinuedFraction );
    }
    
    // Multiplies by exp(-x) x^a / Gamma(a), computed through logarithms.
    result = Math.Exp(-x + a * Math.Log(x) - LogGammaValue) * H;
  }

  /// <summary>
  /// Computes P(a,x) as exp(-x) x^a / Gamma(a) times the sum of x^n / (a(a+1)...(a+n)). For
  /// example, a = 1, x = 1 gives the sum e-1, times 1/e, which is about 0.632.
  /// </summary>
  internal static void GammaSeries(out double result, double a, double x, out double LogGammaValue)
  {
    LogGammaValue = SpecialFunctions.GammaLn(a);

    // x = 0 returns P = 0 before Math.Log(x) is reached. Negative x is rejected here as well,
    // because this method is internal and may be called without the public check.
    if (x <= 0.0)
    {
      if (x < 0.0)
        throw new InvalidArgumentException(StatsStrings.MustBeNonnegative);

      result = 0.0;
      return;
    }
    
    double sum, term;
    const int maxTerms = 10000;
    int i;    
    double a_plus_n;

    // Series - Abramovitch and Stegun
    term = 1.0 / a;
    sum  = term;
    
    a_plus_n = a;
    for (i = 1; i <= maxTerms; i++)
    {            
      a_plus_n += 1.0;
      term = term * (x / a_plus_n );
      sum = sum + term;

      // Stops when the newest term no longer changes the sum at Epsilon precision. If maxTerms
      // terms all fail this test, the method throws.
      if ( Math.Abs(term) < Math.Abs(sum) * Epsilon )
      {
        result = sum * Math.Exp(-x + a * Math.Log(x) - LogGammaValue);
        return;  
      }   
    }
    
    throw new NMathException(StatsStrings.NoConvergenceOfSeries);
  }

  /// <summary>
  /// Factorial function.  
  /// </summary>
  /// <remarks>
  /// <para>
  /// <c>Factorial(n) = n * (n-1) * ... * 2</c>.
  /// </para>
  /// </remarks>
  /// <returns><c>Factorial(n)</c> is returned.</returns>
  [Obsolete("Instead use SpecialFunctions.Factorial().")]
  public static double Factorial(int n)
  {
    return SpecialFunctions.Factorial(n);
  }
  
  /// <summary>
  /// Natural logarithm of the factorial function.  
  /// </summary>
  /// <remarks>
  /// <para>
  /// <c>FactorialLn(n) = ln(n!) = ln( n * (n-1) * ... * 2)</c>.
  /// </para>
  /// </remarks>
  /// <returns><c>FactorialLn(n)</c> is returned.</returns>
  [Obsolete("Instead use SpecialFunctions.FactorialLn().")]
  public static double FactorialLn(int n)
  {
    return SpecialFunctions.FactorialLn(n); 
  }

  /// <summary>
  /// Binomial coefficient function.  
  /// </summary>
  /// <remarks>
  /// <para>
  /// <c>Binomial(n,m) = n! / (m! * (n-m)!)</c>.
  /// </para>
  /// 
  /// </remarks>
  [Obsolete("Instead use SpecialFunctions.Binomial().")]
  public static double Binomial(int n, int m)
  {
    return SpecialFunctions.Binomial(n, m);    
  }
  
  /// <summary>
  /// Natural logarithm of Binomial coefficient function.  
  /// </summary>
  /// <remarks>
  /// <para>
  /// <c>Binomial(n,m) = n! / (m! * (n-m)!)</c>.
  /// </para>
  /// 
  /// </remarks>
  /// <returns><c>ln(Binomial(n,m))</c> is returned.</returns>
  [Obsolete("Instead use SpecialFunctions.BinomialLn().")]
  public static double BinomialLn(int n, int m)
  {
    return SpecialFunctions.BinomialLn(n, m);
  }


  #endregion // Incomplete beta and gamma functions
  
  #region Central Moment functions
  
    /// <summary>
    /// Computes the central moment of a sample, the sum of deviations to
    /// the specified power from the mean.
    /// </summary>
    /// <param name="data">The array of values.</param>
    /// <param name="order">To what power deviations are raised.</param>
    /// <returns> The sum of deviation to the specified power from the mean.</returns>
    public static double CentralMoment( DoubleVector data, int order )
    {    
      // The result is the sum of the powered deviations, not divided by the count. Empty data
      // gives mean 0/0 = NaN, but the second loop then adds nothing, so the result is 0.
      double s = 0.0;
      
      for(int i = 0; i < data.Length; ++i)
        s += data[i];
      
      double mean = s / data.Length;
      
      s = 0.0;
      // Math.Pow takes the integer order as a double. Order 0 gives the count, and order 1 gives a
      // value near 0 apart from rounding.
      for(int i = 0; i < data.Length; ++i)
        s += Math.Pow( data[i] - mean, order );
      
      return s;
    }
    
    /// <summary>
    /// Computes the central moment of a sample, the sum of deviations to
    /// the specified power from the mean.
    /// </summary>
    /// <param name="data">The array of values.</param>
    /// <param name="order">To what power deviations are raised.</param>
    /// <returns> The sum of deviation to the specified power from the mean.</returns>
    public static double CentralMoment( double [] data, int order )
    {    
      double s = 0.0;
      
      for(int i = 0; i < data.Length; ++i)
        s += data[i];
      
      double mean = s / data.Length;
      
      s = 0.0;
      for(int i = 0; i < data.Length; ++i)
        s += Math.Pow( data[i] - mean, order );
      
      return s;
    }
    
    /// <summary>
    /// Computes the central moment of a sample, the sum of deviations to
    /// the specified power from the mean.
    /// </summary>
    /// <param name="data">The array of values.</param>
    /// <param name="order">To what power deviations are raised.</param>
    /// <returns> The sum of deviation to the specified power from the mean.</returns>
    public static double CentralMoment( int [] data, int order ) 
    {    
      double s = 0.0;
      
      for(int i = 0; i < data.Length; ++i)
        s += data[i];
      
      double mean = s / data.Length;
      
      s = 0.0;
      for(int i = 0; i < data.Length; ++i)
        s += Math.Pow( data[i] - mean, order );
      
      return s;
    }
    
    /// <summary>
    /// Computes the central moment of a sample, the sum of deviations to
    /// the specified power from the mean.
    /// </summary>
    /// <param name="data">The array of values.</param>
    /// <param name="order">To what power deviations are raised.</param>
    /// <returns> The sum of deviation to the specified power from the mean.</returns>
    public static double CentralMoment( IDFColumn data, int order ) 
    {    
      double s = 0.0;

      // All three branches make two passes: first the mean, then the powered deviations about that
      // mean.
      int count = data.Count;

      if (data is DFNumericColumn)
      {
        DFNumericColumn dataColumn = (DFNumericColumn)data;

        for (int i = 0; i < count; ++i) 
              s += dataColumn[ i ]; 

        double mean = s/count;

        s = 0.0;
        for ( int i = 0; i < count; ++i ) 
              s += Math.Pow( dataColumn[ i ] - mean, order ); 
      }
      else if (data is DFIntColumn)
      {
        DFIntColumn dataColumn = (DFIntColumn)data;

        for (int i = 0; i < count; ++i) 
              s += (double)dataColumn[ i ]; 

        double mean = s/count;

        s = 0.0;
        for ( int i = 0; i < count; ++i ) 
              s += Math.Pow( (double)dataColumn[ i ] - mean, order ); 
      }
      else
      {
        // Both passes convert every cell, and each pass converts it again. A FormatException from
        // either pass is rethrown as DataConversionException.
        try 
        {
          for (int i = 0; i < count; ++i) 
              s += ConvertToDouble( data[ i ] ); 

          double mean = s/count;

          s = 0.0;
          for ( int i = 0; i < count; ++i ) 
            s += Math.Pow( ConvertToDouble( data[ i ] ) - mean, order ); 
        }
        catch (FormatException e)
        {
          throw new DataConversionException(
            StatsStrings.CentralMomentFormatException, DoubleType, e );
        }
      }
      return s;
    }

  /// <summary>
  /// Computes the central moment of a sample, the sum of deviations to
  /// the specified power from the mean ignoring NaN values.
  /// </summary>
  /// <param name="data">The array of values.</param>
  /// <param name="order">To what power deviations are raised.</param>
  /// <returns> The sum of deviation to the specified power from the mean.</returns>
  /// <remarks>
  /// <para>
  /// If an occurence of NaN appears in the data, that value is ignored when computing the mean.
  /// </para>
  /// </remarks>
  public static double NaNCentralMoment(DoubleVector data, int order)
  {
    double s = 0.0;

    // The mean divides by the number of non-NaN values, not by data.Length. If every value is NaN,
    // num_good is 0 and mean is NaN, but the second loop adds nothing, so the result is 0.
    int num_good = 0;

    for (int i = 0; i < data.Length; ++i)
      if (!double.IsNaN(data[i]))
      {
        s += data[i];
        ++num_good;
      }

    double mean = s / num_good;

    s = 0.0;
    // NaN entries are skipped here too, so they do not make the sum NaN.
    for (int i = 0; i < data.Length; ++i)
      if (!double.IsNaN(data[i]))
        s += Math.Pow(data[i] - mean, order);

    return s;
  }
  #endregion // Central Moment functions

  
}
}

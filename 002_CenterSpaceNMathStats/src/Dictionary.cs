using System;
using System.Collections;
using App.Numerics;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  ///  A sorted collection of key, value pairs.
  /// </summary>
  /// <remarks>
  ///  Adding an entry whose key is already present replaces its value.
  ///  Values can be read back as ints, doubles, bools, strings, arrays
  ///  or a DataFrame.
  /// 
  ///   Usage:
  ///
  ///   Dictionary pairs = new Dictionary()
  ///   pairs.Add(key, val);   or
  ///   pairs[key] = val; 
  ///   
  ///   A string holding entries of the pattern
  ///   var1=val1
  ///   var2=val2 where var1 and var2 are the 
  ///   left of the equal sign and val1 and val2 are the right parts,
  ///   becomes a dictionary keyed by var1 and var2:
  ///   
  ///   Dictionary pairs = Dictionary.FromText(text);
  ///   
  /// </remarks>
  [Serializable]
  internal class Dictionary : System.Collections.SortedList
  {    
    public Dictionary()
    {}

    /// <summary>
    /// Instantiate/convert a collection to this class
    /// </summary>
    /// <param name="cc"> any class that implements ICollection</param>
    /// <returns> new class instantiation</returns>
    static internal Dictionary IndexedFrom(ICollection cc)
    {
        // Each element of aSet becomes a key whose value is its position k, counting from 0 in
        // aSet's order, while the keys themselves end up sorted.
        Set aSet = new Set(cc, LoadState.Idle);
        Dictionary converted = new Dictionary();
        int i = 0;
        for (int k = 0; k < aSet.Count; k++)
        {
            converted.Add(aSet[k], i++);
        }                    
        return (converted);
    }
    
    /// <summary>
    /// Instantiate/convert a String of key=value entries to this class.
    /// </summary>
    /// <param name="text"> text holding key=value entries</param>
    /// <returns> new class instantiation</returns>
    static internal Dictionary FromText(string text)
    {
        string[] seplines = StringSequence.FilterTokens(text);
        Dictionary dictionary = new Dictionary();
        for (int i = 0; i < seplines.Length; i++)
        {
            int j = seplines[i].IndexOf("=");
            // A line with no "=" (-1) or one starting with "=" (0) has no name and is skipped.
            // Only the first "=" splits, so "a=b=c" gives key "a" and value "b=c".
            if (j <= 0) 
            {
                continue;
            }
            else
            {
                string key = seplines[i].Substring(0,j);
                string value = seplines[i].Substring(j+1);
                // Keys and values are stored as trimmed strings; typed reads convert them later. "
                // x = 3 " becomes key "x" with value "3".
                dictionary.Add(key.Trim(), value.Trim());
            }
        }
        return (dictionary);        
    }
    
    internal new object this[object key]
    {
        get
        {
            return base[key];
        }
        set
        {
            // SortedList's indexer returns null for a missing key, so a key stored with a null
            // value also falls to Add here; that Add is then redirected to the overridden Add
            // below, which replaces the value, so the setter never throws on a present key.
            if (base[key] != null)
            {
                base[key] = value;
                return;
            }
            base.Add(key, value);
        }
    }
    
    /// <summary>
    /// Adds the pair, or replaces the value if the key is already present.
    /// </summary>
    /// <param name="key"> </param>
    /// <param name="val"> </param>
    public override void Add(object key, object val)
    {
        // SortedList.Add throws on a duplicate key; checking first turns a repeat into a
        // replacement, which FromText relies on so that a later "name=value" line wins over an
        // earlier one with the same trimmed name.
        if (this.ContainsKey(key))
        {
            base[key] = val;
        }
        else
        {
            base.Add(key, val);
        }
    }
    
    internal string[] StringKeys
    {
        get { return StringSequence.ToStringArray(this.Keys); }        
    }

    internal int[] IntKeys
    {
      get
      {
        int[] x = new int[this.Count];
        int i = 0;
        while (i < this.Count)
        {
          // The cast to int only succeeds when every key is a boxed int, so this suits
          // dictionaries built with int keys; the array follows the sorted key order.
          x[i] = (int)this.GetKey(i);
          i++;
        }
        return x;
      }
    }

    /// <summary>
    /// Get value associated with key. If there is no value then the
    /// default value is returned.
    /// </summary>
    /// <param name="key">index into the dictionary </param>
    /// <param name="dft"> return value if null or no such key</param>
    /// <returns> the value at the key location, or the default if null </returns>
    internal object PropertyValue(object key, object dft)
    {
        // A missing key and a key whose stored value is null both give dft; the two cases are not
        // told apart.
        object retval = this[key];
        if (retval == null)
        {
            return dft;
        }
        else
        {
            return retval;
        }
    }
    
    /// <summary>
    /// Get value associated with key. Throws an error if the key is not found.
    /// </summary>
    /// <param name="key"> </param>
    /// <returns> value associated with the key</returns>
    private object getValCheck(object key)
    {
        object retval = this[key];
        if (retval == null)
        {
            throw new Exception("Dictionary.getValCheck: key not found: " + key.ToString());
        }
        else
        {
            return (retval);
        }
    }    
    
    /// <summary>
    /// Get value associated with key. If there is no value or nonempty value
    /// for this key, then an error is thrown.
    /// </summary>
    /// <param name="key">index into the dictionary </param>
    /// <returns> the value at the key location, cast to an integer </returns>
    internal int GetInt(object key)
    {
        // Run for its throw only, so a missing or null value reports "key not found" instead of
        // surfacing as a conversion failure.
        getValCheck(key);
        try
        {
            return System.Convert.ToInt32(this[key]);            
        }
        catch (Exception e)
        {            
            throw new Exception("Dictionary.getInt: for given key, cannot convert val to int: " + key.ToString());
        }
    }

    /// <summary>
    /// Get value associated with key. If there is no value then the
    /// default value is returned.
    /// </summary>
    /// <param name="key">index into the dictionary </param>
    /// <param name="dft"> return value if null or no such key</param>
    /// <returns> the value at the key location, cast to an integer, or the default if null </returns>
    internal int GetIntOrDefault(object key, int dft)
    {
        object retval = this[key];
        if (retval == null)
        {
            return dft;
        }
        else
        {
            // Unlike GetInt, a failed conversion here is not wrapped, so the Convert exception
            // reaches the caller unchanged.
            return System.Convert.ToInt32(retval);
        }
    }
    
    /// <summary>
    /// Get value associated with key. If there is no value or nonempty value
    /// for this key, then an error is thrown.
    /// </summary>
    /// <param name="key">index into the dictionary </param>
    /// <returns> the value at the key location, cast to a double </returns>
    internal double GetDouble(object key)
    {
        getValCheck(key);
        try
        {
            return System.Convert.ToDouble(this[key]);
        }
        catch (Exception e)
        {
            throw new Exception("Dictionary.getInt: for given key, cannot convert val to int: " + key.ToString());
        }
    }

    /// <summary>
    /// Get value associated with key. If there is no value then the
    /// default value is returned.
    /// </summary>
    /// <param name="key">index into the dictionary </param>
    /// <param name="dft"> return value if null or no such key</param>
    /// <returns> the value at the key location, cast to a double, or the default if null </returns>
    internal double GetDoubleOrDefault(object key, double dft)
    {
        object retval = this[key];
        if (retval == null)
        {
            return dft;
        }
        else
        {
            return System.Convert.ToDouble(retval);
        }
    }

    /// <summary>
    /// Get value associated with key. If there is no value or nonempty value
    /// for this key, then an error is thrown.
    /// </summary>
    /// <param name="key">index into the dictionary </param>
    /// <returns> the value at the key location, cast to a bool </returns>
    internal bool GetBool(object key)
    {        
        getValCheck(key);
        try
        {            
            return System.Convert.ToBoolean(this[key]);
        }
        catch (Exception e)
        {
            throw new Exception("Dictionary.getBool: for given key, cannot convert val to bool: " + key.ToString());
        }
    }

    /// <summary>
    /// Get value associated with key. If there is no value then the
    /// default value is returned.
    /// </summary>
    /// <param name="key">index into the dictionary </param>
    /// <param name="dft"> return value if null or no such key</param>
    /// <returns> the value at the key location, cast to a bool, or the default if null </returns>
    internal bool GetBoolOrDefault(object key, bool dft)
    {
        object retval = this[key];
        if (retval == null)
        {
            return dft;
        }
        else
        {
            return System.Convert.ToBoolean(retval);
        }
    }

    /// <summary>
    /// Get value associated with key. If there is no value or nonempty value
    /// for this key, then an error is thrown.
    /// </summary>
    /// <param name="key">index into the dictionary </param>
    /// <returns> the value at the key location, cast to a string </returns>
    internal string GetString(object key)
    {        
        getValCheck(key);
        try
        {            
            return System.Convert.ToString(this[key]);
        }
        catch (Exception e)
        {
            throw new Exception("Dictionary.getString: for given key, cannot convert val to string: " + key.ToString());
        }
    }

    /// <summary>
    /// Get value associated with key. If there is no value then the
    /// default value is returned.
    /// </summary>
    /// <param name="key">index into the dictionary </param>
    /// <param name="dft"> return value if null or no such key</param>
    /// <returns> the value at the key location, cast to a string, or the default if null </returns>
    internal string GetStringOrDefault(object key, string dft)
    {
        object retval = this[key];
        if (retval == null)
        {
            return dft;
        }
        else
        {
            // ToString on the stored value; an int 5 yields "5" and an array yields its type name.
            return retval.ToString();
        }
    }

    /// <summary>
    /// Get value associated with key. If there is no value then an empty array is returned.
    /// </summary>
    /// <param name="key">index into the dictionary </param>
    /// <returns> the value at the key location, cast to an int array, or an empty array if null </returns>
    internal int[] GetIntArray(object key)
    {
        object retval = this[key];
        if (retval == null) return new int[]{};
        // An already typed array is handed back as the stored instance, so changes the caller
        // makes to it are seen by this dictionary.
        if (retval is int[]) return (int[])retval;
        try
        {            
            // Text values are split on spaces and parsed, so "1 2 3" gives {1, 2, 3}.
            return IntArrays.Parse(StringSequence.Tokenize(retval.ToString(), " "));
        }
        catch (Exception e)
        {
            throw new Exception("Dictionary.getIntArray: for given key, cannot convert val to an int array " + key.ToString());
        }
    }
    
    /// <summary>
    /// Get value associated with key. If there is no value then an empty array is returned.
    /// </summary>
    /// <param name="key">index into the dictionary </param>
    /// <returns> the value at the key location, cast to a double array, or an empty array if null </returns>
    internal double[] GetDoubleArray(object key)
    {
        object retval = this[key];
        if (retval == null) return new double[0];
        if (retval is double[]) return (double[])retval;
        try
        {
            return DoubleArrays.Parse(StringSequence.Tokenize(retval.ToString(), " "));
        }
        catch (Exception e)
        {
            throw new Exception("Dictionary.getIntArray: for given key, cannot convert val to an int array " + key.ToString());
        }
    }

    /// <summary>
    /// Get value associated with key. If there is no value then an empty array is returned.
    /// </summary>
    /// <param name="key">index into the dictionary </param>
    /// <returns> the value at the key location, cast to a string array, or an empty array if null </returns>
    internal string[] GetStringArray(object key)
    {
        object retval = this[key];
        if (retval == null) return new string[0];
        if (retval is string[]) return (string[])retval;
        // A string array is returned as stored; any other value is split on spaces, so "a b" gives
        // {"a", "b"}.
        return StringSequence.Tokenize(retval.ToString(), " ");
    }

    /// <summary>
    /// Get value associated with key and parse it into a DataFrame. The value
    /// must be a parenthesized list of parenthesized rows of equal length.
    /// If there is no value for this key or it is malformed, then an error is thrown.
    /// </summary>
    /// <param name="key">index into the dictionary </param>
    /// <returns> the value at the key location, parsed into a DataFrame </returns>
    internal DataFrame ParseDataFrame(object key, bool colOrderNotRemapped, bool IdNamesDesired, bool DebugInfo)
    {
        string s = GetString(key);
        // The value must be at least three characters and enclosed in one pair of parentheses,
        // such as "((1,2),(3,4))"; "()" is rejected by the length test.
        if (s.Length <= 2 || (s[0] != '(' || s[s.Length - 1] != ')')) 
        {
            throw new Exception("DataFrame conversion error from string, for key= " + key);
        }
        s = s.Substring(1,s.Length - 2);
        // Splitting only outside parentheses keeps each inner "(...)" row whole, so "(1,2),(3,4)"
        // gives two rows, not four pieces.
        string[] s1split = StringSequence.SplitOutsideParentheses(s, ",+");
        int n = s1split.Length;
        int size = 0;
        DataMatrix dict = new DataMatrix();
        for (int i = 0; i < n; i++)
        {
            string s2 = s1split[i];
            // Every row must itself be parenthesized and non-empty, for example "(1,2)".
            if (s2.Length <= 2 || (s2[0] != '(' || s2[s2.Length - 1] != ')')) 
            {
                throw new Exception("DataFrame conversion error from string, for key= " + key);
            }
            s2 = s2.Substring(1, s2.Length - 2);
            string[] s2split = StringSequence.SplitOutsideParentheses(s2, ",+");
            // The first row fixes the column count; any later row with a different count throws,
            // so all rows are equal in length.
            if (i == 0)
            {
                size = s2split.Length;
            }
            else if (s2split.Length != size) 
            {
                throw new Exception("DataFrame conversion error from string, for key= " + key);
            }
            dict.Add(Direction8.NorthEast, s2split);            
        }
        // n and size of zero give an empty DataFrame rather than one built from an empty matrix.
        if (n == 0 || size == 0)
        {
            return new DataFrame();
        }
        else
        {                
            return new DataFrame(dict, colOrderNotRemapped, IdNamesDesired, DebugInfo);
        }
    }
    
    /// <summary>
    /// Self-print useful to the user
    /// </summary>
    /// <returns> print-type string </returns>
    public override string ToString()
    {
        string nl = Environment.NewLine;
        // Entries are printed in sorted key order after the dictionary header, one "key=value" per
        // entry.
        return CollectionFormatter.joinElements(this, ConstString.DICTIONARY + nl, "=", true);
    }
    
    /// <summary>
    /// Joins the entries after a header, key and value separated by elemsep.
    /// </summary>
    /// <param name="header"></param>
    /// <param name="elemsep"> characters typically like a space or an equal sign</param>
    /// <returns></returns>
    internal string JoinEntries(string header, string elemsep)
    {
        return CollectionFormatter.joinElements(this,header, elemsep, true);
    }
    
    /// <summary>
    /// Overrides iterface to make a copy of the class
    /// </summary>
    /// <returns> a new copy of the current class instance</returns>
    public override object Clone()
    {
        // The entries are copied into a new instance, so the copy and the source do not share
        // storage; the keys and values themselves are not cloned.
        Dictionary copy = new Dictionary();
        foreach (DictionaryEntry entry in this)
        {
            copy.Add(entry.Key, entry.Value);
        }
        return copy;
    }
  }
}

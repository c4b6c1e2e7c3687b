/*
 * Packs an array of strings into one char buffer plus an array of their lengths, and ToStrings
 * rebuilds the strings by walking the buffer with a running offset. For example, {"ab","","c"} is
 * stored as "abc" with lengths {2,0,1}, which turns back into "ab", "" and "c".
 */
using System;

namespace CenterSpace.NMath.Stats
{
	[Serializable]
    internal class Rope
    {
        private char[] rope;
        private int[] lengthArray;

        internal Rope( string[] stringArray )
        {
            lengthArray = new int[stringArray.Length];
            int lengthTmp;

            for ( int i = 0; i < stringArray.Length; ++i )
            {
                // A null entry throws here when .Length is read.
                lengthArray[i] = stringArray[i].Length;
            }

            rope = new char[App.Numerics.IntArrays.Sum(lengthArray)];

            lengthTmp = 0;
            for ( int i = 0; i < stringArray.Length; ++i )
            {
                int length;

                length = lengthArray[i];
                
                // lengthTmp is the offset where this string starts in the buffer.
                stringArray[i].CopyTo( 0, rope, lengthTmp, length );

                lengthTmp += length;
            }
        }

        internal string[] ToStrings()
        {
            int lengthTmp = 0;
			string[] array = new string[lengthArray.Length];
            for ( int i = 0; i < lengthArray.Length; ++i )
            {
                int length;

                length = lengthArray[i];

                // Each string reads exactly its recorded length from the running offset.
                string s = new String( rope, lengthTmp, length );

                array[i] = s;

                lengthTmp += length;
            }
		    return array;
        }
    }
}

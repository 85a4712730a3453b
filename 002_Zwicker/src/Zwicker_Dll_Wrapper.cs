/*
 * Declares the entry points of Zwicker_Dll.dll and the structs exchanged with it. The malloc and
 * free functions take the structs by reference so they can set their pointer and bound fields.
 */
using System.Runtime.InteropServices;


namespace Zwicker
{
    public class Zwicker_Dll_Wrapper
    {
        /// <summary>
        /// Returns an int that Zwicker_Dll_Module treats as failure when it is 0.
        /// </summary>
        [DllImport("Zwicker_Dll.dll", CharSet = CharSet.Ansi)]
        public extern static int init_Zwicker(double _sampleRateFilterBank, double _sampleRateZwicker, double _fullScale, int _blockSizeFilterBank);
        
        [DllImport("Zwicker_Dll.dll")]
        public extern static void calc_Zwicker(ref array1dim wavSamples, int offset, int numberOfSamples, char fieldType, ref array1dim resultLoudness, ref array1dim resultVolumeLevel, ref array2dim resultSpecificLoudness);        

        [DllImport("Zwicker_Dll.dll")]
        public extern static void exit_Zwicker();

        [DllImport("Zwicker_Dll.dll")]
        public extern static void malloc1dim(ref array1dim structName, int index0);

        [DllImport("Zwicker_Dll.dll")]
        public extern static void free1dim(ref array1dim structName);

        [DllImport("Zwicker_Dll.dll")]
        public extern static void malloc2dim(ref array2dim structName, int index0, int index1);

        [DllImport("Zwicker_Dll.dll")]
        public extern static void free2dim(ref array2dim structName, int index0);

        /// <summary>
        /// Field order and types must stay in line with the native struct, since it is passed by
        /// reference with sequential layout.
        /// </summary>
        public struct array1dim     // matching datastructure in C-dll
        {
            unsafe public double*  ptrOnArray;
            public int bound0;
        }

        public struct array2dim     // matching datastructure in C-dll
        {
            /// <summary>
            /// Pointer to row pointers, so elements are read as ptrOnArray[row][column].
            /// </summary>
            unsafe public double** ptrOnArray;
            public int bound0;
            public int bound1;
        }
    }
}

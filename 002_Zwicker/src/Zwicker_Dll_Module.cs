/*
 * Drives the native Zwicker loudness calculation through static state. init_Zwicker sets up the
 * library and allocates unmanaged input and result buffers. calc_Zwicker copies one block of
 * samples into those buffers, runs the native calculation and copies the downsampled results back
 * into managed arrays. exit_Zwicker shuts the library down and frees the buffers. Any exception is
 * caught and handed to exceptionHandler with the registered callback, not propagated to the
 * caller.
 */
using System;

namespace Zwicker
{
    public static class Zwicker_Dll_Module
    {
        private static Zwicker_Dll_Wrapper.array1dim m_sourceSamples = new Zwicker_Dll_Wrapper.array1dim();
        private static Zwicker_Dll_Wrapper.array1dim m_resultLoudness = new Zwicker_Dll_Wrapper.array1dim();
        private static Zwicker_Dll_Wrapper.array1dim m_resultVolumeLevel = new Zwicker_Dll_Wrapper.array1dim();
        private static Zwicker_Dll_Wrapper.array2dim m_resultSpecificLoudness = new Zwicker_Dll_Wrapper.array2dim();

        /// <summary>
        /// Set by setupCallbackHandler; while it is null, errors are shown in a message box
        /// instead.
        /// </summary>
        private static I_Zwicker_Wrapper_Callbacks m_callbacks_Wrapper = null;
        /// <summary>
        /// Ratio of filter-bank rate to Zwicker rate; calc_Zwicker uses it to count the result
        /// values to copy back.
        /// </summary>
        private static double m_sampleDownFactor = 0;

        public static void setupCallbackHandler(I_Zwicker_Wrapper_Callbacks handler)
        {
            m_callbacks_Wrapper = handler;
        }
        
        public static void init_Zwicker(double _sampleRateFilterBank, double _sampleRateZwicker, double _fullScale, int _blockSizeFilterBank)
        {
            try
            {
                // A return of 0 from the native init counts as failure; the thrown exception is
                // caught below, so the buffers are not reallocated.
                if (Zwicker_Dll_Wrapper.init_Zwicker(_sampleRateFilterBank,  _sampleRateZwicker,  _fullScale, _blockSizeFilterBank) == 0)
                {
                    String debugString = "Please make sure, the filter Data lies in \"..\\FilterData\\\"";
                    throw new exceptionHandler.ZwickerExceptions(debugString);
                }

                //create mapping on arrays:
                m_sampleDownFactor = _sampleRateFilterBank / _sampleRateZwicker;
                // Example: a 48000 Hz filter bank and a 2000 Hz Zwicker rate give a factor of 24,
                // so a 4800-sample block yields 200 loudness values; the int cast drops any
                // fraction.
                int numOfLoudnessValues = (int)(_blockSizeFilterBank / m_sampleDownFactor);

                // The buffers of an earlier setup are released before new ones are allocated.
                freeBuffers();
                Zwicker_Dll_Wrapper.malloc1dim(ref m_sourceSamples, _blockSizeFilterBank);
                Zwicker_Dll_Wrapper.malloc1dim(ref m_resultLoudness, numOfLoudnessValues);
                Zwicker_Dll_Wrapper.malloc1dim(ref m_resultVolumeLevel, numOfLoudnessValues);
                // Specific loudness is held as 21 rows, each with one value per output time step.
                Zwicker_Dll_Wrapper.malloc2dim(ref m_resultSpecificLoudness, 21, numOfLoudnessValues);
            }
            catch (Exception ex)
            {
                exceptionHandler.handleException(m_callbacks_Wrapper, ex);
            }
        }
        /// <summary>
        /// Needs init_Zwicker first. numberOfSamplesInBlock must not exceed the allocated block
        /// size, because the pointer writes are unchecked. Each result array must hold
        /// numberOfSamplesInBlock divided by the factor entries, with 21 rows for specific
        /// loudness.
        /// </summary>
        public unsafe static void calc_Zwicker(ref double[] sourceSamples, int offset, int numberOfSamplesInBlock, char fieldType, ref double[] resultStorageLoudness, ref double[] resultStorageVolumeLevel, ref double[,] resultStorageSpecificLoudness)
        {
            try
            {
                int i;
                //copy C# data to unmanaged data structure:
                for (i = 0; i < numberOfSamplesInBlock; ++i)
                {
                    // Samples are read from index 0 of sourceSamples; offset is only passed on to
                    // the native call.
                    m_sourceSamples.ptrOnArray[i] = sourceSamples[i];
                }

                //call C-library:
                Zwicker_Dll_Wrapper.calc_Zwicker(ref m_sourceSamples, offset, numberOfSamplesInBlock, fieldType, ref m_resultLoudness, ref m_resultVolumeLevel, ref m_resultSpecificLoudness);

                //copy unmanaged data back to C# arrays:

                int j;
                // Uses the same ratio as init_Zwicker, so with factor 24 a 4800-sample block
                // copies back 200 values per array.
                for (i = 0; i < (int)(numberOfSamplesInBlock / m_sampleDownFactor); i++)
                {
                    resultStorageLoudness[i] = m_resultLoudness.ptrOnArray[i];
                    resultStorageVolumeLevel[i] = m_resultVolumeLevel.ptrOnArray[i];
                    // Row j of the native buffer maps to row j of the managed [band, time] array.
                    for (j = 0; j < 21; ++j)
                        resultStorageSpecificLoudness[j, i] = m_resultSpecificLoudness.ptrOnArray[j][i];
                }
            }
            catch (Exception ex)
            {
                exceptionHandler.handleException(m_callbacks_Wrapper, ex);
            }
        }
        private static void freeBuffers()
        {
            Zwicker_Dll_Wrapper.free1dim(ref m_sourceSamples);
            Zwicker_Dll_Wrapper.free1dim(ref m_resultLoudness);
            Zwicker_Dll_Wrapper.free1dim(ref m_resultVolumeLevel);
            // Passes the struct's own bound0 as free2dim's first-dimension argument.
            Zwicker_Dll_Wrapper.free2dim(ref m_resultSpecificLoudness, m_resultSpecificLoudness.bound0);
        }

        public static void exit_Zwicker()
        {
            try
            {
                Zwicker_Dll_Wrapper.exit_Zwicker();
                // Buffers are freed after the native shutdown; calc_Zwicker must not run again
                // until init_Zwicker reallocates them.
                freeBuffers();
            }
            catch (Exception ex)
            {
                exceptionHandler.handleException(m_callbacks_Wrapper, ex);
            }
        }
    }
}

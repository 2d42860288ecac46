using OscilloscopeLauncher;
using System;
using System.Windows.Forms;

namespace EvteLio
{
    // FrmMDI.cs — Parent window form for ECT Oscilloscope
    // (EvteLio.FrmMDI)
    public partial class FrmMDI : Form
    {
        // ChannelSamples : campioni di un canale acquisito.
        //   - Values      : array valori
        //   - Times       : array istanti
        //   - Offset      : offset del canale
        //   - Scale       : scala del canale
        //   - SampleCount : dimensione del buffer (numero di campioni)
        private class ChannelSamples
        {
            /// <summary>
            /// Each channel keeps parallel Values and Times arrays, both sized to SampleCount by
            /// the constructor.
            /// </summary>
            public double[] Values;
            public double[] Times;
            public double Offset;
            public double Scale;
            public int SampleCount;

            /// <summary>
            /// Array.Resize on a null field allocates a new zero-filled
            /// array of length sampleCount, so both arrays start at zero.
            /// </summary>
            public ChannelSamples(int sampleCount)
            {
                Array.Resize(ref Values, sampleCount);
                Array.Resize(ref Times, sampleCount);
                SampleCount = sampleCount;
            }
        }

        // CaptureRecord : registrazione acquisita
        // Contiene:
        //   - Buffers     : array di canali, ciascuno con buffer di campioni
        //   - RowCount    : numero di canali (channelCount)
        //   - ColumnCount : numero di campioni per canale (sampleCount)
        //   - StartTime   : istante iniziale
        //   - TimeStep    : passo temporale
        private class CaptureRecord
        {
            public ChannelSamples[] Buffers;
            public int RowCount;
            public int ColumnCount;
            public double StartTime;
            public double TimeStep;

            /// <summary>
            /// channelCount channels of sampleCount samples each. RowCount and ColumnCount mirror the constructor
            /// arguments and are not updated if Buffers is resized later.
            /// </summary>
            public CaptureRecord(int channelCount, int sampleCount)
            {
                Array.Resize(ref Buffers, channelCount);
                for (int channel = 0; channel < channelCount; channel++)
                {
                    Buffers[channel] = new ChannelSamples(sampleCount);
                }
                RowCount = channelCount;
                ColumnCount = sampleCount;
            }
        }

        /// <summary>
        /// Used with Control.Invoke to run a refresh on the UI thread.
        /// </summary>
        private delegate void RefreshCallback();

        // Stato del ciclo di acquisizione del worker.
        private enum AcquisitionMode
        {
            Idle,
            Running,
            GracefulEnding
        }
    }
}

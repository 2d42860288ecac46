/*
 * Reads one trigger block from an MDF file: a comment and a list of trigger events, each holding a
 * trigger time and pre- and post-trigger times. Read jumps to the block's offset, reads its fields
 * in file order, loads the comment through TXBLOCK3, and returns the stream to where it was
 * before.
 */
using GallaNor;
using System;
using System.IO;
using System.Text;

namespace ElneTix
{
    public class TRBLOCK3
    {
        private string _comment;
        private ushort _numberOfTriggerEvents;
        private CommonStructures.eventTimes[] _triggerTimes;

        /// <summary>
        /// Defaults leave an empty comment and no events if Read is never called or fails early.
        /// </summary>
        public TRBLOCK3()
        {
            _comment = "";
            _numberOfTriggerEvents = 0;
            _triggerTimes = new CommonStructures.eventTimes[0];
        }


        public ushort NumberOfTriggerEvents { get => _numberOfTriggerEvents;}
        public string Comment { get => _comment; }
        public CommonStructures.eventTimes[] TriggerTimes { get => _triggerTimes;}

        /// <summary>
        /// Returns true only if error is still ok afterwards, so an error already set by the caller
        /// makes it return false even after a good read; after an exception the stream stays where
        /// the failure happened.
        /// </summary>
        public bool Read(
            BinaryReader br, 
            int codePageNumber,         //ASCII:1252
            long pointer, 
            ref MDFReader34.MDFReadError error)
        {
            try
            {
                long inPos = br.BaseStream.Position;

                // Fixed layout from here: 2-byte identifier, 2 bytes read and discarded, 4-byte
                // text pointer, 2-byte event count, then 24 bytes per event.
                br.BaseStream.Position = pointer;
                Encoding.ASCII.GetString(br.ReadBytes(2));                      //hdTMkomm
                br.ReadUInt16();                                                //hdTMres1
                uint hdTMpTX = br.ReadUInt32();
                if (hdTMpTX > 0)
                {
                    TXBLOCK3 TXBLOCK3 = new TXBLOCK3();
                    // TXBLOCK3.Read restores the stream position after its jump, so reading
                    // resumes right after the text pointer; a failed comment read sets error, but
                    // the events are still read.
                    if (TXBLOCK3.Read(br,  hdTMpTX, codePageNumber ,ref error)) _comment = TXBLOCK3.Text;
                }
                _numberOfTriggerEvents = br.ReadUInt16();
                // Array length follows the count, e.g. 3 events read 72 bytes.
                _triggerTimes=new CommonStructures.eventTimes[_numberOfTriggerEvents];
                for (int i = 0; i < (int)_numberOfTriggerEvents; i++)
                {
                    _triggerTimes[i].triggerTime = br.ReadDouble();
                    _triggerTimes[i].preTriggerTime = br.ReadDouble();
                    _triggerTimes[i].postTriggerTime = br.ReadDouble();
                }
                br.BaseStream.Position = inPos;
            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                error = MDFReader34.MDFReadError.generalReadError;
            }
            return (error == MDFReader34.MDFReadError.ok);
        }
    }
}

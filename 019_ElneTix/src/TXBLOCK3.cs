/*
 * Reads a text block at a given file offset: a 2-byte identifier, a 2-byte block length and the
 * text, decoded with the caller's code page and then passed through Clean0. The stream position is
 * restored afterwards so the caller can keep reading.
 */
using GallaNor;
using System;
using System.IO;
using System.Text;

namespace ElneTix
{
    public class TXBLOCK3
    {
        private string _text;
        public TXBLOCK3()
        {
            _text = "";
        }

        public string Text { get => _text;}


        public bool Read(BinaryReader br, long pointer, int codePageNumber, ref MDFReader34.MDFReadError error)                  //from file pos
        {
            // A pointer within 4 bytes of the end returns false without setting error.
            if (pointer >= br.BaseStream.Length -4) return false;
            try
            {
                long back = br.BaseStream.Position;
                br.BaseStream.Position = pointer;

                Encoding.ASCII.GetString(br.ReadBytes(2));
                ushort len = br.ReadUInt16();
                // The length includes the 4 header bytes, so 10 gives 6 text bytes; a length below
                // 4 throws and sets error.
                _text = Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(len - 4)).Clean0();

                br.BaseStream.Position = back;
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

/*
 * Reads a stream from its current position to its end into a byte array of exactly the bytes read.
 */
using System;

namespace Renmenex.ContentUpdate.CUBusinessLogic
{
    public class Helper
    {

        /// <summary>
        /// Reads the InputStream's bytes and copies to a byte array.
        /// </summary>
        /// <param name="stream"></param>
        /// <returns></returns>
        public static byte[] ReadToEnd(System.IO.Stream stream)
        {
            long originalPosition = stream.Position;

            byte[] readBuffer = new byte[4096];

            int totalBytesRead = 0;
            int bytesRead;

            // Each read fills only the buffer's unused tail, until Read returns 0 at the end of
            // the stream.
            while ((bytesRead = stream.Read(readBuffer, totalBytesRead, readBuffer.Length - totalBytesRead)) > 0)
            {
                totalBytesRead += bytesRead;

                if (totalBytesRead == readBuffer.Length)
                {
                    // A full buffer may sit at the end of the stream, so one byte is probed; if
                    // there is one, the buffer doubles, e.g. 4096 to 8192, and stores it.
                    int nextByte = stream.ReadByte();
                    if (nextByte != -1)
                    {
                        byte[] temp = new byte[readBuffer.Length * 2];
                        Buffer.BlockCopy(readBuffer, 0, temp, 0, readBuffer.Length);
                        Buffer.SetByte(temp, totalBytesRead, (byte)nextByte);
                        readBuffer = temp;
                        totalBytesRead++;
                    }
                }
            }

            byte[] buffer = readBuffer;
            // Trims to the bytes read: 5000 bytes leave an 8192 buffer copied into 5000 bytes; an
            // empty stream gives an empty array.
            if (readBuffer.Length != totalBytesRead)
            {
                buffer = new byte[totalBytesRead];
                Buffer.BlockCopy(readBuffer, 0, buffer, 0, totalBytesRead);
            }
            return buffer;
        }

    }
}

/*
 * Reads a stream to its end into a byte array whose length is exactly the number of bytes read,
 * growing the buffer by doubling. When the buffer fills, the code reads one extra byte to find out
 * whether the stream has ended, so a stream whose length matches the initial size is returned
 * without a further copy.
 */
using System;
using System.IO;

namespace DaltaRia.Framework.Common.Text
{
    /// <summary>
    /// Summary description for StreamingHelper.
    /// </summary>
    public class StreamingHelper
    {
        public StreamingHelper()
        {
        }
        ///<summary>
        /// Reads data from a stream into a byte buffer
        /// </summary>
        /// <remarks>
        /// This method is ideal when you already know the length of the stream
        /// to be read. Rather than repeatedly doubling the size of the buffer once
        /// it's full and having to copy all the data, this code will just read the
        /// data into a buffer of the exact right size.
        /// </remarks>
        /// <param name="stream">Stream to read from</param>
        /// <param name="initialLength">Initial buffer length. Must be 0 or greater.</param>
        /// <returns>An array with the contents of the stream</returns>
        public static byte[] ReadAll(Stream stream, int initialLength)
        {
            // If we've been passed an unhelpful initial buffer size, 
            // then use a default size
            if (initialLength < 1)
            {
                // A zero or negative size falls back to 32768 bytes.
                initialLength = 32768;
            }
	
            byte[] buffer = new byte[initialLength];
            int read = 0;
		
            int chunk;
            // Read may return fewer bytes than asked, so the offset moves by each chunk until Read
            // returns 0.
            while ( (chunk=stream.Read(buffer, read, buffer.Length-read)) > 0)
            {
                read += chunk;
			
                // If we've reached the end of our buffer, check to see if there's
                // any more information in the stream
                if (read == buffer.Length)
                {
                    int nextByte = stream.ReadByte();
				
                    // End of stream? If so, we're done
                    if (nextByte == -1)
                    {
                        // The stream held exactly buffer.Length bytes, so the full buffer is
                        // already the right size.
                        return buffer;
                    }
				
                    // Nope. Resize the buffer, put in the byte we've just
                    // read, and continue for another pass
                    byte[] newBuffer = new byte[buffer.Length*2];
                    Array.Copy(buffer, newBuffer, buffer.Length);
                    // The probe byte goes at position read, which is the first free slot of the
                    // doubled buffer.
                    newBuffer[read]=(byte)nextByte;
                    buffer = newBuffer;
                    read++;
                }
            }
            // Buffer is now too big. Shrink it.
            byte[] ret = new byte[read];
            // Example: initialLength 4 with a 6-byte stream reads 4 bytes, the probe finds byte 5,
            // the buffer grows to 8, one more byte is read, and 6 bytes are copied out. An empty
            // stream gives an empty array.
            Array.Copy(buffer, ret, read);
            return ret;
        }
    }//end StreamingHelper class
}

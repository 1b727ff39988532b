/*
 * Turns an embedded resource stream into bytes. A leading flag byte selects DES decryption,
 * deflate decompression, both in that order, or neither. Decrypted and decompressed bytes go into
 * two static MemoryStreams that are created on first use and reused, so the whole method runs
 * under one lock. The last stage that ran supplies the result; with neither flag, the bytes after
 * the flag are returned as read.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Reflection;
using System.Security.Cryptography;

namespace App.Validation
{
    internal class PayloadDecoder {
        /// <summary>
        /// Each buffer is created once, sized from the first stream's length, and then rewound
        /// rather than recreated on later calls.
        /// </summary>
        private static MemoryStream compressionMemoryStream = null;
        private static MemoryStream decompressionMemoryStream = null;

        const int decompressionCopySize = 1000;
        /// <summary>
        /// These sentinels match the checks below, so capacity always comes from a length: the
        /// input length for decryption and twice the decrypted length for decompression.
        /// </summary>
        const int decompressionThreshold = int.MinValue;
        const int compressionThreshold = int.MaxValue;
        private static object lockObject = new object();

        internal static byte[] DecodeResource(Stream stream) {
            lock (lockObject) {
                Stream returnStream = stream;

                // At end of stream ReadByte returns -1, which the byte cast turns into 255, so
                // both flag bits read as set.
                int compressionFlag = (byte)stream.ReadByte();
                MemoryStream ms = null;

                // Bit 1: the payload is DES encrypted, bit 2: the payload is deflate compressed

                if((compressionFlag & 1) != 0) { //encrypted, decrypt with DES first
                    DESCryptoServiceProvider cryptoServiceProvider = new DESCryptoServiceProvider();

                    // Read 8-byte initialization vector
                    byte[] rgbIV = new byte[8];
                    // After the flag byte come an 8-byte IV and an 8-byte key, so the ciphertext
                    // starts at offset 17.
                    int ivLength = stream.Read(rgbIV, 0, 8);
                    cryptoServiceProvider.IV = rgbIV;

                    // Read 8-byte key
                    byte[] rgbKey = new byte[8];
                    int keyLength = stream.Read(rgbKey, 0, 8);

                    // If the key is all zeros, use the assembly's public key token instead
                    bool isKeyEmpty = true;
                    foreach (byte keyByte in rgbKey) {
                        if (keyByte != 0) {
                            isKeyEmpty = false;
                            break;
                        }
                    }

                    if (isKeyEmpty) {
                        rgbKey = Assembly.GetExecutingAssembly().GetName().GetPublicKeyToken();
                    }

                    cryptoServiceProvider.Key = rgbKey;

                    // Decrypt the stream

                    if (compressionMemoryStream == null) {
                        if (compressionThreshold == int.MaxValue)
                            compressionMemoryStream = new MemoryStream((int)stream.Length);
                        else
                            compressionMemoryStream = new MemoryStream(compressionThreshold);
                    }

                    compressionMemoryStream.Position = 0;

                    ICryptoTransform transform = cryptoServiceProvider.CreateDecryptor();

                    int blockSize = transform.InputBlockSize;
                    int outputSize = transform.OutputBlockSize;
                    byte[] output = new byte[transform.OutputBlockSize];
                    byte[] input = new byte[transform.InputBlockSize];
                    // Feeds whole blocks while more than one block remains, keeping the last block
                    // for TransformFinalBlock, which strips padding. Example: a 57-byte stream has
                    // 40 ciphertext bytes from position 17; the loop runs at 17, 25, 33 and 41,
                    // and the final call gets the 8 bytes from 49.
                    int transformLength = (int)stream.Position;
                    while ((transformLength + blockSize) < stream.Length) {
                        int buffLength = stream.Read(input, 0, blockSize);
                        int howmany = transform.TransformBlock(input, 0, blockSize, output,0);
                        compressionMemoryStream.Write(output,0, howmany);
                        transformLength += blockSize;
                    }

                    int buff = stream.Read(input, 0, (int)(stream.Length - transformLength));
                    byte[] finalResult = transform.TransformFinalBlock(input, 0, (int)(stream.Length - transformLength));
                    compressionMemoryStream.Write(finalResult, 0, finalResult.Length);

                    returnStream = compressionMemoryStream;

                    // Rewound so the decompression stage, which reads returnStream, starts at the
                    // first byte of plaintext.
                    returnStream.Position = 0;
                    ms = compressionMemoryStream;
                }
                if((compressionFlag & 2) != 0) {
                    // If inflating throws, the exception is dropped and ms keeps the decrypted
                    // buffer, or stays null when nothing was decrypted.
                    try {
                        if (decompressionMemoryStream == null) {

                            if (decompressionThreshold == int.MinValue)
                                decompressionMemoryStream = new MemoryStream((int)returnStream.Length * 2);
                            else
                                decompressionMemoryStream = new MemoryStream(decompressionThreshold);

                        }
                        decompressionMemoryStream.Position = 0;

                        // returnStream is the decrypted buffer when bit 1 was set, otherwise the
                        // original stream just past the flag byte.
                        DeflateStream decompressionStream = new DeflateStream(returnStream, CompressionMode.Decompress);
                        int readCount = PayloadDecoder.decompressionCopySize;

                        int length = 0;

                        byte[] readBuffer = new byte[readCount];
                        // Reads in 1000-byte chunks and stops after the first read that returns
                        // fewer than 1000 bytes.
                        do {
                            length = decompressionStream.Read(readBuffer, 0, readCount);

                            if (length > 0) decompressionMemoryStream.Write(readBuffer, 0, length);

                        } while (length >= readCount);

                        ms = decompressionMemoryStream;
                    }
                    catch (Exception) {
                    }
                }

                if (ms != null) {
                    return ms.ToArray();
                } else {
                    byte[] result = new byte[stream.Length - stream.Position];
                    int buff = stream.Read(result, 0, result.Length);
                    return result;
                }
            }
        }
    }
}

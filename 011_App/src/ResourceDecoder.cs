/*
 * Turns an embedded resource stream into bytes according to a leading header byte. Bit 0x01 means
 * DES-encrypted and bit 0x02 means deflate-compressed. When both bits are set, decryption runs
 * first and decompression reads its output. Decrypted and decompressed data go into static
 * MemoryStreams that every call reuses, so the whole method runs under one lock. With neither bit
 * set, the bytes after the header are returned as they are.
 */
using System;
using System.IO;
using System.Net.Sockets;
using System.Security;
using System.Security.Permissions;
using System.Reflection;
using System.Security.Cryptography;
using System.IO.Compression; 

namespace App{
    // used to decode the embedded string table
    internal class ResourceDecoder{
        /// <summary>
        /// Relies on Length and Position, so the stream must be seekable; the first byte read at
        /// the current position is taken as the header.
        /// </summary>
        internal static byte[] DecodeResource(System.IO.Stream inStream){
           lock(_lock){
                Stream inStr = inStream;
                MemoryStream outMStr=null;
                byte header = (byte)inStream.ReadByte();
                
                //First decrypt the bytes if encrypted.
                if ((header & 0x01) != 0){

                    // When encrypted, the header is followed by 8 IV bytes, then 8 key bytes, then
                    // the ciphertext up to the end of the stream.
                    byte[] iv = new byte[8];
                    int iv_read   = inStream.Read(iv,0,8); 
                    DES DESalg = new DESCryptoServiceProvider();
                    DESalg.IV = iv;
                    
                    byte[] key = new byte[8];
                    int key_read  = inStream.Read(key, 0, 8);
                    bool key_was_null = true;
                    // When all eight key bytes are zero, the executing assembly's public key token
                    // is used as the DES key instead.
                    foreach (byte b in key) if (b != 0) {key_was_null = false; break;}
                    if(key_was_null) key = System.Reflection.Assembly.GetExecutingAssembly().GetName().GetPublicKeyToken();
                    
                    DESalg.Key = key;


                    //Do decryption
                    if (_decryptedStream == null){
                        // Int32.MaxValue marks that no size was preset, and the buffer's capacity
                        // is then taken from the input stream's length.
                        if (_decryptedStreamLength == Int32.MaxValue)
                            _decryptedStream = new MemoryStream((int)inStream.Length);
                        else
                            _decryptedStream = new MemoryStream(_decryptedStreamLength);
                    }
                    _decryptedStream.Position = 0;
                    ICryptoTransform decryptor = DESalg.CreateDecryptor();
                    int block_size_in = decryptor.InputBlockSize;
                    int block_size_out = decryptor.OutputBlockSize;
                    byte[] outbytes = new byte[decryptor.OutputBlockSize];
                    byte[] inbytes = new byte[decryptor.InputBlockSize];
                    
                    // count starts just past the header, IV and key, 17 bytes in a stream read
                    // from its start, and tracks how much input has been consumed.
                    int count = (int) inStream.Position;
                    // The strict less-than keeps the last block for TransformFinalBlock, which
                    // removes padding. For example, a 41-byte stream starting at 17 loops at 17
                    // and 25, then stops at 33 because 33+8 is not below 41, and the last 8 bytes
                    // go to the final transform.
                    while ( count + block_size_in <inStream.Length ){
                        int res = inStream.Read(inbytes, 0, block_size_in);
                        int outlen = decryptor.TransformBlock(inbytes, 0, block_size_in, outbytes, 0);
                        _decryptedStream.Write(outbytes,0,outlen);
                        count+= block_size_in;
                    }
                    //Final transform
                    int ret = inStream.Read(inbytes, 0, (int)(inStream.Length - count));
                    byte[] finalBytes = decryptor.TransformFinalBlock(inbytes, 0, (int)(inStream.Length - count));
                    _decryptedStream.Write(finalBytes,0,finalBytes.Length);                        
                    
                    //Done
                    inStr = _decryptedStream;
                    // Rewound so that decompression, if requested, reads the plaintext from its
                    // start.
                    inStr.Position = 0;
                    outMStr = _decryptedStream;
                }
                
                //If compressed, uncompress the data.
                if (( header & 0x02) != 0){
                    // An exception while decompressing is caught and ignored. outMStr then stays
                    // as the decrypted stream if there is one, or null, which makes the raw path
                    // below run.
                    try{ 
                        if (_uncompressedStream == null){
                            // Int32.MinValue marks that no size was preset, and capacity then
                            // defaults to twice the input length.
                            if (_uncompressedStreamLength == Int32.MinValue) 
                                _uncompressedStream = new MemoryStream((int)inStr.Length*2);
                            else 
                                _uncompressedStream = new MemoryStream(_uncompressedStreamLength);
                        }
                        _uncompressedStream.Position = 0;
                        DeflateStream gzip = new DeflateStream(inStr,CompressionMode.Decompress);   
                        // Output is pulled in 1000-byte chunks, and a read that returns less than
                        // a full chunk ends the loop.
                        int size = 1000;
                        byte[] writeData = new byte[size];
                        while (true)
                        {
                            int writeLen = gzip.Read(writeData, 0, size);
                            if (writeLen > 0)
                                _uncompressedStream.Write(writeData, 0, writeLen);
                            if (writeLen < size)
                                break;
                        }
                        outMStr = _uncompressedStream;
                    }catch(Exception){}
                }

                //Return the bytes to the caller. 
                if (outMStr != null) 
                    return outMStr.ToArray();

                //Neither encrypted nor compressed: return the rest of the stream as it is.
                byte[] nullarraybecauseimconfusedbythisprogramminglanguage = new Byte[inStream.Length - inStream.Position];
                // The array is sized to everything after the header, so the header byte is not
                // part of the result.
                int actuallength = inStream.Read(nullarraybecauseimconfusedbythisprogramminglanguage,0,nullarraybecauseimconfusedbythisprogramminglanguage.Length);
                return nullarraybecauseimconfusedbythisprogramminglanguage;
            }
        }
        /// <summary>
        /// These buffers are shared between calls. Each use resets Position to 0, and the result
        /// leaves through ToArray.
        /// </summary>
        static MemoryStream _decryptedStream;
        static MemoryStream _uncompressedStream;
        /// <summary>
        /// Serialises all use of the shared buffers.
        /// </summary>
        static object _lock = new object();
        static private int _uncompressedStreamLength = Int32.MinValue;
        static private int _decryptedStreamLength = Int32.MaxValue;

    }
}

/*
 * Keeps a string table that is decoded once from the assembly's manifest resource, and returns
 * strings from it by byte offset. Each string is stored as a length prefix followed by UTF-16
 * bytes, and the result is interned.
 */
using System.Text;
using System.IO;
using System.Net.Sockets;
using System.Security;
using System.Security.Permissions;
using System.Reflection;
using System.Security.Cryptography;
using System.IO.Compression; 

namespace App{
    #region ResourceStrings
    
    internal class ResourceStrings{
        /// <summary>
        /// The prefix counts bytes, not characters. The top bits of its first byte set its width: 0
        /// gives one byte (0–127), 10 gives two bytes with 14 bits, and 11 gives four bytes with 30
        /// bits. For example, 0x81 0x04 gives (0x01&lt;&lt;8)|0x04 = 260 bytes, which is 130
        /// characters.
        /// </summary>
        internal static string ReadString(int offset){
            int str_length = 0;
            if ((ResourceData[offset] & 0x80) == 0){
                str_length = (int)ResourceData[offset];
                offset+=1;
            }
            else if((ResourceData[offset] & 0x40) == 0) {
                str_length = ((int)ResourceData[offset] & ~0x80) << 8;
                str_length|= (int)ResourceData[offset+1];
                offset+=2;
            }
            else {
                str_length = ((int)ResourceData[offset] & ~0xC0) << 24;
                str_length|= (int)ResourceData[offset+1] << 16;
                str_length|= (int)ResourceData[offset+2] <<  8;
                str_length|= (int)ResourceData[offset+3];
                offset+=4;
            }
            if (str_length<=0)
                return string.Empty;
            string val_str = Encoding.Unicode.GetString((byte[])ResourceStrings.ResourceData, offset, str_length);
            // Interning makes equal strings share one instance across calls.
            return string.Intern(val_str);
        }



        static internal readonly byte[]    ResourceData;
        
        
        
        static ResourceStrings(){
            
            // Initialize the ResourceData only once.
            if(ResourceData == null){

                //extract the embedded constant pool.
                Assembly myAssembly = Assembly.GetExecutingAssembly();
                // The resource name is the assembly's simple name written twice, back to back.
                Stream resStream = myAssembly.GetManifestResourceStream(
                        myAssembly.GetName().Name + myAssembly.GetName().Name );
                ResourceData = ResourceDecoder.DecodeResource(resStream);
            }
        }
    }
    #endregion
}

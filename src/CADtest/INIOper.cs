/*
 * Reads and writes string values under the C2Config section of one INI file through the Win32
 * profile-string functions. The file location is a static path built once from the file name, and
 * GetValue, SetValue and Path all use it.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.IO;//文件操作

namespace CADtest
{
    /// <summary>
    /// 操作INI文件的类
    /// </summary>
    class INIOper
    {
        #region 读取指定ini文件的API
        /// <summary>
        /// 写INI文件，将<para>section</para>小节的<para>key</para>键设置为<para>val</para>
        /// </summary>
        /// <param name="section">小节</param>
        /// <param name="key">键</param>
        /// <param name="val">value值</param>
        /// <param name="filepath">文件路径</param>
        [DllImport("kernel32")]
        private static extern long WritePrivateProfileString(string section, string key, string val, string filepath);
        /// <summary>
        /// 取得INI文件，取得<para>section</para>小节的<para>key</para>键的值
        /// </summary>
        /// <param name="section">小节</param>
        /// <param name="key">键</param>
        /// <param name="filePath">文件路径</param>
        [DllImport("kernel32")]
        private static extern int GetPrivateProfileString(string section, string key, string def, System.Text.StringBuilder retval, int size, string filePath);
        #endregion

        /// <summary>
        /// 读取<para>key</para>的值
        /// </summary>
        public static string GetValue(string key)
        {
            // The buffer holds 1024 characters, so a longer value comes back cut short. A missing
            // key or file yields the empty default.
            StringBuilder returnText = new StringBuilder(1024);
            GetPrivateProfileString("C2Config",key, "", returnText, 1024, Inifilepath);
            return returnText.ToString();
        }
        /// <summary>
        /// 写入<para>key</para>的值为<para>value</para>
        /// </summary>
        public static void SetValue(string key,string value)
        {
            try
            {
                // The section is always C2Config, and the key is created or overwritten with
                // value.
                WritePrivateProfileString("C2Config", key, value, Inifilepath);
            }
            catch (Exception e)
            {
                throw e;
            }
        }
        /// <summary>
        /// 获取INI文件路径
        /// </summary>
        public static string Path()
        {
            return Inifilepath;
        }

        private static string Inifilename = "C2Config.ini";//ini文件名
        /// <summary>
        /// Static fields initialise in textual order, so Inifilename must stay above this line. If
        /// it were moved below, it would still be null here and the path would end in the directory
        /// alone.
        /// </summary>
        private static string Inifilepath = @"E:\CAD二开\CADtest\myLoad\bin\Debug\" + Inifilename;//ini文件所在位置


    }
}

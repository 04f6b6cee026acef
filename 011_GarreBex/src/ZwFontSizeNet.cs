/*
 * Reads and writes the drawing's TEXTSIZE system variable as text for a font-size picker.
 * NeedSetValue starts true and nothing in this class reads it.
 */
using System;
using EvnoTec.ZaldeLix.ApplicationServices;

namespace GarreBex
{
    /// <summary>
    /// 字体大小的选择框
    /// </summary>
    public class ZwFontSizeNet
    {
        /// <summary>
        /// 是否需要改变字体大小的值
        /// </summary>
        public bool NeedSetValue { get; set; }

        /// <summary>
        /// 构造函数
        /// </summary>
        public ZwFontSizeNet() 
        {
            NeedSetValue = true;
        }
        /// <summary>
        /// 设置字体大小
        /// </summary>
        /// <param name="textsize">字体大小的值</param>
        public void SetDisplayTextSize(String textsize)
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            // The document is locked around the write because it changes a system variable of the
            // active document.
            using (doc.LockDocument())
            {
                Application.SetSystemVariable("TEXTSIZE", Convert.ToDouble(textsize));
            }
        }
        /// <summary>
        /// 获取字体大小
        /// </summary>
        /// <returns>字体大小</returns>
        public string GetDisplayTextSize()
        {
            double size = Convert.ToDouble(Application.GetSystemVariable("TEXTSIZE"));
            // The "0.####" format keeps at most four decimals and drops trailing zeros: 2.5 gives
            // "2.5", 2.123456 gives "2.1235" and 3.0 gives "3".
            return size.ToString("0.####");
        }
    }
}

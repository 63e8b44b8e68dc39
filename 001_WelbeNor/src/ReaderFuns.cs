/*
 * Turns framed byte requests into calls on a native card-reader library, then frames the results
 * as hex replies. Each handler reads its request from the shared buffer Constants.cGbReceData,
 * where byte [1] is a length and parameters start at [3]. It checks the connection flag
 * (ComPortConnect excepted) and the length, calls the native functions it needs, copies any output
 * back into the same buffer from [4], sets Constants.nGbRetLen and calls AnswerOK, or calls
 * AnswerErr on failure. Both builders leave the finished reply in Constants.strGbRetData, which
 * the next handler overwrites, so a caller must read it before issuing another request.
 */
using System;
using System.Runtime.InteropServices;

namespace WelbeNor
{
    /// <summary>
    /// All members are static and share one connection flag plus the buffers in Constants, so
    /// handlers are not independent of each other: building a reply overwrites bytes of the request
    /// it came from.
    /// </summary>
    public class ReaderFuns
    {
        /// <summary>
        /// Set to true only after rf_init_com succeeds in ComPortConnect. It is cleared by
        /// ComPortConnect before it reopens and by ComPortClose after a successful close, and every
        /// other Com handler refuses to run while it is false.
        /// </summary>
        static bool bConnectedDevice = false;

        #region API 函数声明

        #region 动态库申明

        [DllImport("kernel32.dll")]
        private static extern void sleep(int dwMilliseconds);

        /// <summary>
        /// The handlers treat a 0 return from these imports as success and otherwise report an
        /// error. Parameters declared as ref Byte are given the first element of a byte array, so
        /// the native side gets a pointer to that element and reads or writes the array from there
        /// on; the arrays passed must be large enough for whatever it writes.
        /// </summary>
        [DllImport("PelteNiaHID.dll")]
        private static extern int lib_ver(ref uint pVer);


        /// <summary>
        /// Takes a device index and two identifiers; ComPortConnect passes index 0 and fixed values
        /// for both.
        /// </summary>
        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_init_com(Int16 icdev, int nVID, int nPID);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_ClosePort();

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_antenna_sta(Int16 icdev, Byte mode);

        /// <summary>
        /// pLen gives how many bytes at pData are sent; ComRfAntenna passes 3.
        /// </summary>
        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_change_wait_time(Int16 icdev, ref Byte pData, Byte pLen);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_init_type(Int16 icdev, Byte type);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_beep(Int16 icdev, Byte msec);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_light(Int16 icdev, Byte color);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_get_snr(Int16 icdev, ref Byte pSnr, ref Byte pRLength);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_get_model(Int16 icdev, ref Byte pVersion);

        /// <summary>
        /// Neither handler that calls this returns the tag type written to pTagType.
        /// </summary>
        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_request(Int16 icdev, Byte mode, ref UInt16 pTagType);

        /// <summary>
        /// ComRequestCard passes the fixed bcnt 4; pRLength reports how many serial bytes were
        /// written to pSnr.
        /// </summary>
        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_anticoll(Int16 icdev, Byte bcnt, ref Byte pSnr, ref Byte pRLength);

        /// <summary>
        /// srcLen is the serial length that rf_anticoll reported in the same request; Size receives
        /// a signed byte.
        /// </summary>
        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_select(Int16 icdev, ref Byte pSnr, Byte srcLen, ref SByte Size);

        /// <summary>
        /// key points at six key bytes that the M1 handlers copy from request bytes [5..10]; those
        /// handlers only let mode 0x60 or 0x61 through.
        /// </summary>
        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_M1_authentication2(Int16 icdev, Byte mode, Byte block, ref Byte key);

        /// <summary>
        /// The value operations take a 32-bit signed value, which the handlers assemble big-endian
        /// from four request bytes.
        /// </summary>
        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_M1_initval(Int16 icdev, Byte adr, Int32 value);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_M1_increment(Int16 icdev, Byte adr, Int32 value);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_M1_decrement(Int16 icdev, Byte adr, Int32 value);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_M1_readval(Int16 icdev, Byte adr, ref Int32 pValue);

        /// <summary>
        /// pLen reports the number of bytes read, and the handlers that use this accept only a
        /// 16-byte result.
        /// </summary>
        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_M1_read(Int16 icdev, Byte adr, ref Byte pData, ref Byte pLen);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_M1_write(Int16 icdev, Byte adr, ref Byte pData);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_M1_restore(Int16 icdev, Byte adr);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_M1_transfer(Int16 icdev, Byte adr);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_halt(Int16 icdev);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_atqb(Int16 icdev, Byte model, ref Byte pData, ref Byte pMsgLg);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_typea_rst(Int16 icdev, Byte model, ref Byte pData, ref Byte pMsgLg);

        /// <summary>
        /// cmdLen is an Int32 here but a Byte in rf_sam_cos and rf_sam_cos2, so the handlers keep
        /// it as int for this call and cast it to byte for the SAM calls.
        /// </summary>
        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_cos_command(Int16 icdev, ref Byte pCommand, Int32 cmdLen, ref Byte pData, ref Byte pMsgLg);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_ul_select(Int16 icdev, ref Byte pData, ref Byte pLen);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_ul_write(Int16 icdev, Byte page, ref Byte pData);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_Ntag_Fast_Read(Int16 icdev, Byte cStartAdr, Byte cEndAdr, ref Byte pData, ref Byte pLen);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_Ntag_Get_Version(Int16 icdev, ref Byte pData, ref Byte pLen);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_Ntag_Password_Auth(Int16 icdev, ref Byte cPassword, ref Byte pData, ref Byte pLen);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_Ntag_Read_CNT(Int16 icdev, ref Byte pData, ref Byte pLen);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_Ntag_Read_Signature(Int16 icdev, ref Byte pData, ref Byte pLen);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_NFC_Select_Sector(Int16 icdev, Byte cSectorNo);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_st_select(Int16 icdev, ref Byte pData);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_st_completion(Int16 icdev);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_srix4k_getuid(Int16 icdev, ref Byte Puid, ref Byte pLen);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_srix4k_readblock(Int16 icdev, Byte block, ref Byte pData, ref Byte pLen);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_srix4k_writeblock(Int16 icdev, Byte block, ref Byte pData);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_sri512_writelockreg(Int16 icdev, ref Byte lockreg);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_srix4k_writelockreg(Int16 icdev, Byte lockreg);

        /// <summary>
        /// The ISO 15693 functions that take a model byte and pUID get the model from request byte
        /// [3] and eight UID bytes from [4..11].
        /// </summary>
        [DllImport("PelteNiaHID.dll")]
        private static extern int ISO15693_Inventory(Int16 icdev, ref Byte pData, ref Byte pLen);

        [DllImport("PelteNiaHID.dll")]
        private static extern int ISO15693_Stay_Quiet(Int16 icdev, ref Byte pUID);

        [DllImport("PelteNiaHID.dll")]
        private static extern int ISO15693_Select(Int16 icdev, ref Byte pUID);

        [DllImport("PelteNiaHID.dll")]
        private static extern int ISO15693_Reset_To_Ready(Int16 icdev, Byte model, ref Byte pUID);

        /// <summary>
        /// block and number give a start block and a count; Com15693Read rejects a count of 0
        /// before calling.
        /// </summary>
        [DllImport("PelteNiaHID.dll")]
        private static extern int ISO15693_Read(Int16 icdev, Byte model, ref Byte pUID, Byte block, Byte number, ref Byte pData, ref Byte plen);

        [DllImport("PelteNiaHID.dll")]
        private static extern int ISO15693_Write(Int16 icdev, Byte model, ref Byte pUID, Byte block, ref Byte pData);

        [DllImport("PelteNiaHID.dll")]
        private static extern int ISO15693_Lock_Block(Int16 icdev, Byte model, ref Byte pUID, Byte block);

        [DllImport("PelteNiaHID.dll")]
        private static extern int ISO15693_Write_AFI(Int16 icdev, Byte model, ref Byte pUID, Byte AFI);

        [DllImport("PelteNiaHID.dll")]
        private static extern int ISO15693_Lock_AFI(Int16 icdev, Byte model, ref Byte pUID);

        [DllImport("PelteNiaHID.dll")]
        private static extern int ISO15693_Write_DSFID(Int16 icdev, Byte model, ref Byte pUID, Byte DSFID);

        [DllImport("PelteNiaHID.dll")]
        private static extern int ISO15693_Lock_DSFID(Int16 icdev, Byte model, ref Byte pUID);

        [DllImport("PelteNiaHID.dll")]
        private static extern int ISO15693_Get_System_Information(Int16 icdev, Byte model, ref Byte pUID, ref Byte pData, ref Byte pLen);

        [DllImport("PelteNiaHID.dll")]
        private static extern int ISO15693_Get_Block_Security(Int16 icdev, Byte model, ref Byte pUID, Byte cStartBlockNo, Byte cReadNo, ref Byte pData, ref Byte pLen);

        [DllImport("PelteNiaHID.dll")]
        private static extern int ISO15693_SET_EAS_ICODE(Int16 icdev, Byte model, ref Byte pUID);

        [DllImport("PelteNiaHID.dll")]
        private static extern int ISO15693_RESET_EAS_ICODE(Int16 icdev, Byte model, ref Byte pUID);

        [DllImport("PelteNiaHID.dll")]
        private static extern int ISO15693_EAS_ALARM_ICODE(Int16 icdev, Byte model, ref Byte pUID, ref Byte pData, ref Byte pLen);

        [DllImport("PelteNiaHID.dll")]
        private static extern int ISO15693_LOCK_EAS_ICODE(Int16 icdev, Byte model, ref Byte pUID);

        /// <summary>
        /// ComSAMReset takes bound from request byte [3] and calls this before rf_sam_rst.
        /// </summary>
        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_init_sam(Int16 icdev, Byte bound);
        
        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_sam_rst(Int16 icdev, ref Byte pData, ref Byte pLen);

        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_sam_cos(Int16 icdev, ref Byte pCommand, Byte cmdLen, ref Byte pData, ref Byte pMsgLg);

        //SAM增加的接口命令(2014-02-12)
        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_sam_rst2(Int16 icdev, Byte cSetting, ref Byte pData, ref Byte pLen);

        //SAM增加的接口命令(2014-02-12)
        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_sam_cos2(Int16 icdev, Byte cSamNo, ref Byte pCommand, Byte cmdLen, ref Byte pData, ref Byte pMsgLg);

        //获取名片加密UID
        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_get_namecard_uid(Int16 icdev, Byte cSamNo, ref Byte pData, ref Byte pMsgLg);

        //获取Felica UID（2016-07-18）
        [DllImport("PelteNiaHID.dll")]
        private static extern int rf_felica_get_uid(Int16 icdev, ref Byte pData, ref Byte pMsgLg);

        #endregion

        #region 通用函数

        //报文回应-成功
        public static void AnswerOK()
        {
            // Builds the success reply in place. The frame is start byte 0x02, a length byte, byte
            // [2] left as it was in the request, status 0x00 at [3], the data the handler already
            // placed from [4], and end byte 0x03. nGbRetLen counts the status byte plus the data
            // bytes, so handlers set it to 1 plus the number of data bytes.
            int nLength = 0;
            int i = 0;
            string strTemp = string.Empty;

            // Four framing bytes (0x02, length, [2], end 0x03) plus nGbRetLen. Example: a handler
            // returning four data bytes sets nGbRetLen to 5, giving nLength 9, length byte 6 and
            // the end byte at index 8, just after data bytes [4..7].
            nLength = 4 + Constants.nGbRetLen;
            // The length byte holds nLength-3, at most 255, so a reply of more than 253 data
            // bytes cannot be framed and is answered as an overflow error.
            if (nLength - 3 > 0xFF)
            {
                AnswerErr(Constants.MI_OVERFLOW_ERR);
                return;
            }
            Constants.cGbReceData[0] = 0x02;
            // The length counts the bytes from [2] up to the one before the end byte. Requests are
            // checked the same way: length 0x01 carries only byte [2], and 0x02 adds one parameter
            // at [3].
            Constants.cGbReceData[1] = System.Convert.ToByte(nLength - 3);
            // Status 0x00 marks success; AnswerErr puts the error code in this same position.
            Constants.cGbReceData[3] = 0x00;
            // Writing the end byte at nLength - 1 places it directly after the data and overwrites
            // whatever request byte was there.
            Constants.cGbReceData[nLength - 1] = 0x03;
            for (i = 0; i < nLength; i++)
            {
                // X2 gives two uppercase hex digits per byte, so the string length is always twice
                // nLength.
                strTemp += Constants.cGbReceData[i].ToString("X2");
            }
            Constants.strGbRetData = "";
            Constants.strGbRetData = strTemp;
        }

        //报文回应-失败
        public static void AnswerErr(int nErrNo)
        {
            // Builds a five-byte error reply: 0x02, length 0x02, byte [2] kept from the request,
            // the error code at [3] and 0x03 at [4]. It does not read nGbRetLen, and any data a
            // handler already wrote at [4] is replaced by the end byte.
            int nLength = 0;
            int i = 0;
            string strTemp = string.Empty;

            nLength = 5;
            Constants.cGbReceData[0] = 0x02;
            Constants.cGbReceData[1] = 0x02;
            // The cast keeps only the low 8 bits of the code. In C#'s default unchecked context a
            // code of -1 becomes 0xFF, and a code of 0x123 becomes 0x23.
            Constants.cGbReceData[3] = (byte)(nErrNo);
            Constants.cGbReceData[4] = 0x03;
            // With nLength fixed at 5, the error string is ten hex digits long.
            for (i = 0; i < nLength; i++)
            {
                strTemp += Constants.cGbReceData[i].ToString("X2");
            }
            Constants.strGbRetData = "";
            Constants.strGbRetData = strTemp;
        }
        #endregion

        #region 设备通信接口
        /// <summary>
        /// One handler with two layouts chosen by the length byte. A length of 0x02 sets the antenna
        /// from the single byte at [3]. A length of 0x04 passes three bytes from [3] to rf_change_wait_time.
        /// Any other length is rejected with -2.
        /// </summary>
        public static void ComRfAntenna()
        {
            // Every handler here uses device index 0.
            Int16 iDevice = 0;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x02
                &&Constants.cGbReceData[1] != 0x04)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            int iResult;
            
            if (Constants.cGbReceData[1] == 0x02)
                iResult = rf_antenna_sta(iDevice, Constants.cGbReceData[3]);
            else
                iResult = rf_change_wait_time(iDevice, ref Constants.cGbReceData[3], 0x03);
            // A nonzero result from either call goes back as the error byte, subject only to the
            // truncation in AnswerErr.
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return; ;
            }

            // A status-only reply has nLength 5 and length byte 0x02.
            Constants.nGbRetLen = 1;

            AnswerOK();
        }

        //读取库版本
        public static void ComGetLibVer()
        {
            // Returns the library version as two bytes. Like most handlers, it fails with
            // COMM_PORT_NOT_OPEN before touching the library if no device is connected.
            int iResult;
            UInt32 pVer = 0;
            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }
            // Length 0x01 means the request carries no parameters after byte [2].
            if (Constants.cGbReceData[1] != 0x01)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            iResult = lib_ver(ref pVer);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            // Only the low 16 bits of pVer are returned, high byte first. For example, pVer
            // 0x00001234 gives [4]=0x12 and [5]=0x34, and any higher bits are dropped.
            Constants.cGbReceData[4] = (byte)(pVer >> 0x08);
            Constants.cGbReceData[5] = (byte)(pVer);

            // The status byte plus the two version bytes.
            Constants.nGbRetLen = 3;

            AnswerOK();
        }

        //通信端口关闭
        public static void ComPortClose()
        {
            // Closing requires an open connection, so a request on a closed port gets
            // COMM_PORT_NOT_OPEN rather than a success.
            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x01)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            int iResult = rf_ClosePort();
            // The flag is cleared only when the close succeeds, so after a failed close the other
            // handlers still treat the device as connected.
            if (iResult == 0)
            {
                bConnectedDevice = false;
                Constants.nGbRetLen = 1;
                AnswerOK();
            }
            else
                AnswerErr(iResult);
        }

        //通信端口打开
        public static void ComPortConnect()
        {
            // The only handler that runs without an existing connection.
            int iResult;
            int nVID = 0;
            int nPID = 0;

            if (Constants.cGbReceData[1] != 0x05)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            // The flag is cleared first, so if the open below fails the reader is left marked as
            // disconnected, even if it had been connected before.
            bConnectedDevice = false;

            // Any open port is closed first. The close result is replaced by the open result below
            // and does not affect the reply.
            iResult = rf_ClosePort();

            nVID = 6790;
            nPID = 57360;

            iResult = rf_init_com(0, nVID, nPID);

            // On success the reply is the bare status byte; on failure it carries the library's
            // code from rf_init_com.
            if (iResult == 0)
            {
                bConnectedDevice = true;
                Constants.nGbRetLen = 1;
                AnswerOK();
            }
            else
            {
                bConnectedDevice = false; ;
                Constants.nGbRetLen = 1;
                AnswerErr(iResult);
            }
        }

        //获取硬件版本
        public static void ComGetHwVer()
        {
            // pData holds up to 10 bytes from rf_get_model, of which only the first two are
            // returned.
            Int16 iDevice = 0;
            int iResult;
            byte[] pData = new byte[10];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }
            if (Constants.cGbReceData[1] != 0x01)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            iResult = rf_get_model(iDevice, ref pData[0]);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }

            // Copies pData[0] and pData[1] to [4] and [5]; nGbRetLen 3 is the status plus these
            // two bytes.
            for (int i = 0; i < 2; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 3;

            AnswerOK();
        }

        //获取获取设备标识
        public static void ComGetDeviceSnr()
        {
            // Returns a reader serial of whatever length rf_get_snr reports, into a 100-byte
            // buffer.
            Int16 iDevice = 0;
            int iResult;
            byte[] pData = new byte[100];
            byte pLen = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }
            if (Constants.cGbReceData[1] != 0x01)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            iResult = rf_get_snr(iDevice, ref pData[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            // A reported length of 0 gives a reply with only the status byte.
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pLen;

            AnswerOK();
        }

        //获取获发声音指令
        public static void ComRfBeep()
        {
            // Forwards the single parameter byte at [3] to rf_beep as its msec argument and
            // returns only a status.
            Int16 iDevice = 0;
            int iResult;
            Byte cMsec = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x02)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            cMsec = Constants.cGbReceData[3];
            iResult = rf_beep(iDevice, cMsec);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }

            Constants.nGbRetLen = 1;

            AnswerOK();
        }

        //初始化读写器模式
        public static void ComInitType()
        {
            // Passes byte [3] to rf_init_type as it is and returns only a status.
            Int16 iDevice = 0;
            int iResult;
            Byte cType = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x02)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            cType = Constants.cGbReceData[3];
            iResult = rf_init_type(iDevice, cType);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            Constants.nGbRetLen = 1;

            AnswerOK();
        }

        //指示灯控制指令
        public static void ComRfLight()
        {
            // Passes byte [3] to rf_light unchanged and returns only a status.
            Int16 iDevice = 0;
            int iResult;
            Byte cBrightTime = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x02)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            cBrightTime = Constants.cGbReceData[3];
            iResult = rf_light(iDevice, cBrightTime);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }

            Constants.nGbRetLen = 1;

            AnswerOK();
        }
        #endregion

        #region 射频卡通信接口
        //射频卡请求
        public static void ComRequestCard()
        {
            // Runs three steps in order: rf_request with the mode from [3], rf_anticoll to get the
            // card serial, then rf_select on that serial. Each step runs only if the one before it
            // succeeded, and the serial is returned only if selection also succeeds.
            Int16 iDevice = 0;
            int iResult;
            Byte cMode = 0x52;
            // Fixed count passed to rf_anticoll; the request does not set it.
            Byte bcnt = 0x04;
            byte[] pSnr = new byte[10];
            UInt16 pTagType = 0x00;
            Byte pLen = 0x00;
            // pSize receives the library's size output but is not returned to the client.
            SByte pSize = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }
            if (Constants.cGbReceData[1] != 0x02)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            cMode = Constants.cGbReceData[3];

            iResult = rf_request(iDevice, cMode, ref pTagType);
            if (iResult != 0)
            {
                // A failed request is reported with a fixed code rather than the library's result,
                // so the client cannot tell which library error occurred.
                AnswerErr(Constants.COMM_TYPEA_REQUEST_ERR);
                return;
            }
            iResult = rf_anticoll(iDevice, bcnt, ref pSnr[0], ref pLen);
            if (iResult != 0)
            {
                // A failed anticollision likewise gets its own fixed code.
                AnswerErr(Constants.COMM_TYPEA_ANTICOLL_ERR);
                return;
            }

            // The serial is copied to [4..] before rf_select runs. If selection then fails,
            // AnswerErr overwrites [4] with the end byte, and the copied serial is not part of the
            // five-byte reply.
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pSnr[i];
            }


            // pLen from rf_anticoll is passed as the serial length, so rf_select uses exactly the
            // bytes just collected.
            iResult = rf_select(iDevice, ref pSnr[0], pLen, ref pSize);
            if (iResult == 0)
            {
                // A 4-byte serial gives nGbRetLen 5.
                Constants.nGbRetLen = 1 + pLen;

                AnswerOK();
            }
            else
                AnswerErr(iResult);
        }

        //M1卡读扇区块
        public static void ComM1Read()
        {
            // Authenticates to one block with the key from the request, then reads that block.
            // Request layout for length 0x09: [3] mode, [4] block number, [5..10] six key bytes.
            Int16 iDevice = 0;
            int iResult = 0;
            Byte cMode = 0x60;
            byte[] pKey = new byte[10];
            Byte block = 0x00;
            byte[] pData = new byte[260];
            Byte pLen = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x09)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            cMode = Constants.cGbReceData[3];
            // Other mode values are rejected before any card access.
            if (cMode != 0x60 && cMode != 0x61)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            
            block = Constants.cGbReceData[4];

            for (int i = 0; i < 6; i++)
            {
                pKey[i] = Constants.cGbReceData[5 + i];
            }

            // Authentication must succeed before the read. A failure here is reported as
            // COMM_TYPEA_AUTH_ERR whatever the library's code was.
            iResult = rf_M1_authentication2(iDevice, cMode, block, ref pKey[0]);
            if (iResult != 0)
            {
                AnswerErr(Constants.COMM_TYPEA_AUTH_ERR);
                return;
            }
            iResult = rf_M1_read(iDevice, block, ref pData[0], ref pLen);
            // A successful call that returns other than 16 bytes is also treated as a read error.
            if (iResult != 0 ||pLen != 16)
            {
                AnswerErr(Constants.COMM_TYPEA_READ_ERR);
                return;
            }
            // The 16 data bytes overwrite [4..19], which held the block number and key; both were
            // copied out already, so nothing still needed is lost. The reply has nGbRetLen 17 and
            // length byte 18.
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pLen;

            AnswerOK();
        }

        //M1卡写扇区块
        public static void ComM1Write()
        {
            // Uses the same authentication step as ComM1Read, then writes 16 bytes. Length 0x19
            // (25) covers byte [2], mode, block, six key bytes and 16 data bytes at [11..26].
            Int16 iDevice = 0;
            int iResult;
            Byte cMode = 0x60;
            byte[] pKey = new byte[10];
            Byte block = 0x00;
            byte[] pData = new byte[16];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x19)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            cMode = Constants.cGbReceData[3];
            if (cMode != 0x60 && cMode != 0x61)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            block = Constants.cGbReceData[4];

            for (int i = 0; i < 6; i++)
            {
                pKey[i] = Constants.cGbReceData[5 + i];
            }

            iResult = rf_M1_authentication2(iDevice, cMode, block, ref pKey[0]);
            if (iResult != 0)
            {
                AnswerErr(Constants.COMM_TYPEA_AUTH_ERR);
                return;
            }

            for (int i = 0; i < 16; i++)
            {
                pData[i] = Constants.cGbReceData[11 + i];
            }

            // A write failure returns the library's own code, whereas the authentication step uses
            // a fixed code.
            iResult = rf_M1_write(iDevice, block, ref pData[0]);
            if (iResult == 0)
            {
                Constants.nGbRetLen = 1;

                AnswerOK();
            }
            else
                AnswerErr(iResult);
        }

        //M1卡建立扇区块
        public static void ComM1InitValue()
        {
            // Authenticates, then writes a value into the block. Length 0x0D (13) covers byte [2],
            // mode, block, six key bytes and a four-byte value at [11..14].
            Int16 iDevice = 0;
            int iResult;
            Byte cMode = 0x60;
            byte[] pKey = new byte[10];
            Byte block = 0x00;
            int value = 0;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x0D)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            cMode = Constants.cGbReceData[3];
            if (cMode != 0x60 && cMode != 0x61)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            block = Constants.cGbReceData[4];

            for (int i = 0; i < 6; i++)
            {
                pKey[i] = Constants.cGbReceData[5 + i];
            }

            iResult = rf_M1_authentication2(iDevice, cMode, block, ref pKey[0]);
            if (iResult != 0)
            {
                AnswerErr(Constants.COMM_TYPEA_AUTH_ERR);
                return;
            }

            // The value is read big-endian, so bytes 00 00 01 F4 give 500. Byte [11] lands in the
            // sign bit, so a first byte of 0x80 or more yields a negative Int32; FF FF FF FF, for
            // example, gives -1.
            value = Constants.cGbReceData[11] << 0x18 | Constants.cGbReceData[12] << 0x10 | Constants.cGbReceData[13] << 0x08 | Constants.cGbReceData[14];

            iResult = rf_M1_initval(iDevice, block, value);
            if (iResult == 0)
            {
                Constants.nGbRetLen = 1;
                AnswerOK();
            }
            else
                AnswerErr(iResult);
        }

        //M1卡值增加块
        public static void ComM1IncValue()
        {
            // Uses the same layout and authentication as ComM1InitValue; the four-byte value at
            // [11..14] is the amount passed to rf_M1_increment.
            Int16 iDevice = 0;
            int iResult;
            Byte cMode = 0x60;
            byte[] pKey = new byte[10];
            Byte block = 0x00;
            int value = 0;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x0D)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            cMode = Constants.cGbReceData[3];
            if (cMode != 0x60 && cMode != 0x61)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            block = Constants.cGbReceData[4];

            for (int i = 0; i < 6; i++)
            {
                pKey[i] = Constants.cGbReceData[5 + i];
            }

            iResult = rf_M1_authentication2(iDevice, cMode, block, ref pKey[0]);
            if (iResult != 0)
            {
                AnswerErr(Constants.COMM_TYPEA_AUTH_ERR);
                return;
            }

            // Built big-endian as in ComM1InitValue, so 00 00 00 0A passes 10.
            value = Constants.cGbReceData[11] << 0x18 | Constants.cGbReceData[12] << 0x10 | Constants.cGbReceData[13] << 0x08 | Constants.cGbReceData[14];

            iResult = rf_M1_increment(iDevice, block, value);
            if (iResult == 0)
            {
                Constants.nGbRetLen = 1;

                AnswerOK();
            }
            else
                AnswerErr(iResult);
        }

        //M1卡值降低块
        public static void ComM1DecValue()
        {
            // Uses the same layout and authentication as ComM1IncValue, with the amount passed to
            // rf_M1_decrement.
            Int16 iDevice = 0;
            int iResult;
            Byte cMode = 0x60;
            byte[] pKey = new byte[10];
            Byte block = 0x00;
            int value = 0;
            string strValue = string.Empty;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x0D)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            cMode = Constants.cGbReceData[3];
            if (cMode != 0x60 && cMode != 0x61)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            block = Constants.cGbReceData[4];

            for (int i = 0; i < 6; i++)
            {
                pKey[i] = Constants.cGbReceData[5 + i];
            }

            iResult = rf_M1_authentication2(iDevice, cMode, block, ref pKey[0]);
            if (iResult != 0)
            {
                AnswerErr(Constants.COMM_TYPEA_AUTH_ERR);
                return;
            }

            for (int i = 0; i < 4; i++)
            {
                strValue += Constants.cGbReceData[11 + i].ToString("X2");
            }

            // Same big-endian assembly, so 00 00 00 64 passes 100.
            value = Constants.cGbReceData[11] << 0x18 | Constants.cGbReceData[12] << 0x10 | Constants.cGbReceData[13] << 0x08 | Constants.cGbReceData[14];

            iResult = rf_M1_decrement(iDevice, block, value);
            if (iResult == 0)
            {
                Constants.nGbRetLen = 1;

                AnswerOK();
            }
            else
                AnswerErr(iResult);
        }

        //M1卡读块值
        public static void ComM1ReadValue()
        {
            // Authenticates with the same mode, block and key layout as ComM1Read (length 0x09),
            // then returns the block's value.
            Int16 iDevice = 0;
            int iResult;
            Byte cMode = 0x60;
            byte[] pKey = new byte[10];
            Byte block = 0x00;
            int value = 0;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }
            if (Constants.cGbReceData[1] != 0x09)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }


            cMode = Constants.cGbReceData[3];
            if (cMode != 0x60 && cMode != 0x61)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            block = Constants.cGbReceData[4];

            for (int i = 0; i < 6; i++)
            {
                pKey[i] = Constants.cGbReceData[5 + i];
            }

            iResult = rf_M1_authentication2(iDevice, cMode, block, ref pKey[0]);
            if (iResult != 0)
            {
                AnswerErr(Constants.COMM_TYPEA_AUTH_ERR);
                return;
            }
            iResult = rf_M1_readval(iDevice, block, ref value);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            // The value goes back big-endian in [4..7], the reverse of how the write handlers
            // assemble it. So -1 returns FF FF FF FF, and 500 returns 00 00 01 F4.
            Constants.cGbReceData[4] = (byte)(value >> 0x18);
            Constants.cGbReceData[5] = (byte)(value >> 0x10);
            Constants.cGbReceData[6] = (byte)(value >> 0x08);
            Constants.cGbReceData[7] = (byte)(value);


            // Status plus four value bytes.
            Constants.nGbRetLen = 0x05;

            AnswerOK();
        }

        //M1卡备份值
        public static void ComM1BackupValue()
        {
            // Calls rf_M1_restore with the block at [3], then rf_M1_transfer with the block at
            // [4]. It does no key authentication of its own.
            Int16 iDevice = 0;
            int iResult;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            // Length 0x03 is byte [2] plus the two block numbers.
            if (Constants.cGbReceData[1] != 0x03)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            iResult = rf_M1_restore(iDevice, Constants.cGbReceData[3]);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }

            // The transfer runs only after the restore succeeds, and a failure in either step
            // returns that step's library code.
            iResult = rf_M1_transfer(iDevice, Constants.cGbReceData[4]);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }

            Constants.nGbRetLen = 1;
            AnswerOK();

        }

        //射频卡中止指令
        public static void ComRfHalt()
        {
            // Takes no parameters and returns only a status.
            Int16 iDevice = 0;
            int iResult;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }
            if (Constants.cGbReceData[1] != 0x01)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            iResult = rf_halt(iDevice);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }

            Constants.nGbRetLen = 1;
            AnswerOK();
        }

        //三代身份证CPU复位
        public static void Com14443BCPURst()
        {
            // Passes the model byte from [3] to rf_atqb and returns the response bytes it reports.
            // pData has room for 300 bytes, but pMsgLg is a byte, so at most 255 come back.
            Int16 iDevice = 0;
            int iResult;
            Byte model = 0x01;
            byte[] pData = new byte[300];
            Byte pMsgLg = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x02)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            model = Constants.cGbReceData[3];
            iResult = rf_atqb(iDevice, model, ref pData[0], ref pMsgLg);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            // A response of 254 or 255 bytes makes nGbRetLen 255 or 256, which trips the overflow
            // check in AnswerOK, so the client gets an error instead of the data.
            for (int i = 0; i < pMsgLg; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pMsgLg;

            AnswerOK();
        }

        //EMV复位
        public static void Com14443ACPURst()
        {
            // Same shape as Com14443BCPURst, but it calls rf_typea_rst; the model byte comes from
            // [3].
            Int16 iDevice = 0;
            int iResult;
            Byte model = 0x52;
            byte[] pData = new byte[300];
            Byte pMsgLg = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x02)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            model = Constants.cGbReceData[3];
            iResult = rf_typea_rst(iDevice, model, ref pData[0], ref pMsgLg);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            for (int i = 0; i < pMsgLg; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pMsgLg;

            AnswerOK();
        }

        //EMV命令操作
        public static void Com14443ACPUCos()
        {
            // Sends a command taken directly from the request buffer and returns the card's
            // response. Everything after byte [2] is the command, so a length byte of 0x06 means
            // five command bytes at [3..7].
            Int16 iDevice = 0;
            int iResult;
            byte[] pData = new byte[300];
            Byte pMsgLg = 0x00;
            int cmdLen = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            // A length of 0 would make the command length negative; 0x01 gives a zero-length
            // command.
            if (Constants.cGbReceData[1] < 0x01)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            cmdLen = Constants.cGbReceData[1] - 0x01;

            // Passing a reference into Constants.cGbReceData hands the library the request bytes
            // in place. The response is copied over that same buffer from [4], after the call
            // returns.
            iResult = rf_cos_command(iDevice, ref Constants.cGbReceData[3], cmdLen, ref pData[0], ref pMsgLg);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            for (int i = 0; i < pMsgLg; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }

            Constants.nGbRetLen = 1 + pMsgLg;

            AnswerOK();
        }

        //超轻卡选卡
        public static void ComULRequestCard()
        {
            // Works like ComRequestCard, but rf_ul_select replaces both the anticollision and the
            // select step.
            Int16 iDevice = 0;
            int iResult;
            Byte cMode = 0x52;
            Byte bcnt = 0x04;
            byte[] pSnr = new byte[10];
            UInt16 pTagType = 0x00;
            Byte pLen = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }
            if (Constants.cGbReceData[1] != 0x02)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            cMode = Constants.cGbReceData[3];

            iResult = rf_request(iDevice, cMode, ref pTagType);
            if (iResult != 0)
            {
                AnswerErr(Constants.COMM_TYPEA_REQUEST_ERR);
                return;
            }

            // rf_ul_select reports the serial length in pLen; a failure is reported with the
            // anticollision code.
            iResult = rf_ul_select(iDevice, ref pSnr[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(Constants.COMM_TYPEA_ANTICOLL_ERR);
                return;
            }

            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pSnr[i];
            }
            Constants.nGbRetLen = 1 + pLen;
            AnswerOK();
        }

        //超轻卡读块
        public static void ComULRead()
        {
            // Reads with rf_M1_read and no authentication, taking the page number from [3]. As in
            // ComM1Read, any result other than exactly 16 bytes is a read error.
            Int16 iDevice = 0;
            int iResult;
            byte block = 0x00;
            byte[] pData = new byte[260];
            Byte pLen = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x02)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            block = Constants.cGbReceData[3];

            iResult = rf_M1_read(iDevice, block, ref pData[0], ref pLen);
            if (iResult != 0||pLen != 16)
            {
                AnswerErr(Constants.COMM_TYPEA_READ_ERR);
                return;
            }

            // The 16 bytes go to [4..19], giving nGbRetLen 17.
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }

            Constants.nGbRetLen = 1 + pLen;
            AnswerOK();
        }

        //超轻卡写块
        public static void ComULWrite()
        {
            // Writes four bytes to a page. Length 0x06 covers byte [2], the page number at [3] and
            // the data at [4..7].
            Int16 iDevice = 0;
            int iResult;
            byte block = 0x00;
            byte[] pData = new byte[4];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x06)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            block = Constants.cGbReceData[3];

            for (int i = 0; i < 4; i++)
            {
                pData[i] = Constants.cGbReceData[4 + i];
            }
            iResult = rf_ul_write(iDevice, block, ref pData[0]);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            Constants.nGbRetLen = 1;

            AnswerOK();
        }

        //NFC2.0设置扇区块
        public static void ComNFC2SelectSector()
        {
            // Passes the sector number at [3] to rf_NFC_Select_Sector and returns only a status.
            Int16 iDevice = 0;
            int iResult;
            byte cSectorNo = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x02)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            cSectorNo = Constants.cGbReceData[3];

            iResult = rf_NFC_Select_Sector(iDevice, cSectorNo);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }

            Constants.nGbRetLen = 1;
            AnswerOK();
        }

        //超轻卡读取版本
        public static void ComNtagGetVer()
        {
            // Returns the version bytes reported by rf_Ntag_Get_Version; the request carries no
            // parameters.
            Int16 iDevice = 0;
           
            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x01)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            int iResult;
            byte[] pData = new byte[260];
            Byte pLen = 0x00; ;

            iResult = rf_Ntag_Get_Version(iDevice, ref pData[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pLen;

            AnswerOK();

        }

        //超轻快速读卡
        public static void ComNtagFastRead()
        {
            // Reads from the start address at [3] to the end address at [4] in one call; length
            // 0x03 covers byte [2] and the two addresses.
            Int16 iDevice = 0;
            int iResult;
            Byte cStartAdr = 0x00;
            Byte EndAdr = 0x00;
            byte[] pData = new byte[260];
            Byte pLen = 0x00; ;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x03)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            cStartAdr = Constants.cGbReceData[3];
            EndAdr = Constants.cGbReceData[4];

            iResult = rf_Ntag_Fast_Read(iDevice, cStartAdr, EndAdr, ref pData[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            // The response starts at [4], where the end address was; that value was already copied
            // into EndAdr.
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pLen;

            AnswerOK();
        }

        //超轻卡读取计数器
        public static void ComNtagReadCNT()
        {
            // Returns the counter bytes reported by rf_Ntag_Read_CNT; the request carries no
            // parameters.
            Int16 iDevice = 0;
           
            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x01)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            int iResult;
            byte[] pData = new byte[260];
            Byte pLen = 0x00; ;

            iResult = rf_Ntag_Read_CNT(iDevice, ref pData[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pLen;

            AnswerOK();

        }

        //超轻密码认证
        public static void ComNtagPwdAuth()
        {
            // Length 0x05 covers byte [2] and four password bytes at [3..6], which the library
            // reads straight from the request buffer.
            Int16 iDevice = 0;
            int iResult;
            byte[] pData = new byte[260];
            Byte pLen = 0x00; ;
            
            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x05)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            iResult = rf_Ntag_Password_Auth(iDevice, ref Constants.cGbReceData[3], ref pData[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            // The returned bytes are written from [4] on, over the last three password bytes.
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pLen;

            AnswerOK();
        }

        //超轻读签名
        public static void ComNtagReadSignature()
        {
            // Returns the signature bytes reported by rf_Ntag_Read_Signature; the request carries
            // no parameters.
            Int16 iDevice = 0;
            
            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x01)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            int iResult;
            byte[] pData = new byte[260];
            Byte pLen = 0x00; ;

            iResult = rf_Ntag_Read_Signature(iDevice, ref pData[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pLen;

            AnswerOK();

        }

        //SRI512选卡接口
        public static void ComStSelect()
        {
            // Returns the single byte pData[0] from rf_st_select, so nGbRetLen 2 is the status
            // plus that byte.
            Int16 iDevice = 0;
            int iResult;
            byte[] pData = new byte[100];
            

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }
            if (Constants.cGbReceData[1] != 0x01)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            iResult = rf_st_select(iDevice, ref pData[0]);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            Constants.cGbReceData[4] = pData[0];

            Constants.nGbRetLen = 2;

            AnswerOK();
        }

        //SRI512完成接口
        public static void ComStCompletion()
        {
            // Calls rf_st_completion with no parameters and returns only a status.
            Int16 iDevice = 0;
            int iResult;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }
            if (Constants.cGbReceData[1] != 0x01)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            iResult = rf_st_completion(iDevice);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }

            Constants.nGbRetLen = 1;
            AnswerOK();
        }

        //SRI512获取UID
        public static void ComSTGetUID()
        {
            // Returns the UID bytes reported by rf_srix4k_getuid, into a 100-byte buffer.
            Int16 iDevice = 0;
            int iResult;
            byte[] pData = new byte[100];
            Byte pLen = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }
            if (Constants.cGbReceData[1] != 0x01)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            iResult = rf_srix4k_getuid(iDevice, ref pData[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pLen;

            AnswerOK();
        }

        //SRI512读卡块
        public static void ComSTRead()
        {
            // Reads the block numbered at [3] and returns as many bytes as the library reports.
            // Unlike ComULRead, it has no fixed-size check.
            Int16 iDevice = 0;
            int iResult;
            Byte block = 0x00;
            byte[] pData = new byte[100];
            Byte pLen = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x02)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            block = Constants.cGbReceData[3];

            iResult = rf_srix4k_readblock(iDevice, block, ref pData[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }

            Constants.nGbRetLen = 1 + pLen;
            AnswerOK();
        }

        //SRI512写卡块
        public static void ComSTWrite()
        {
            // Length 0x06 covers byte [2], the block number at [3] and four data bytes at [4..7],
            // the same layout as ComULWrite.
            Int16 iDevice = 0;
            int iResult;
            Byte block = 0x00;
            byte[] pData = new byte[4];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x06)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            block = Constants.cGbReceData[3];
            for (int i = 0; i < 4; i++)
            {
                pData[i] = Constants.cGbReceData[4 + i];
            }

            iResult = rf_srix4k_writeblock(iDevice, block, ref pData[0]);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            Constants.nGbRetLen = 1;

            AnswerOK();
        }

        //SRI512写锁块4字节
        public static void ComSTWrite4BytesLockReg()
        {
            // Length 0x05 covers byte [2] and four lock-register bytes at [3..6], which are copied
            // into pData before the call.
            Int16 iDevice = 0;
            int iResult;
            byte[] pData = new byte[4];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }
            if (Constants.cGbReceData[1] != 0x05)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            for (int i = 0; i < 4; i++)
            {
                pData[i] = Constants.cGbReceData[3 + i];
            }

            iResult = rf_sri512_writelockreg(iDevice, ref pData[0]);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            Constants.nGbRetLen = 1;

            AnswerOK();
        }

        //SRI512写锁块1字节
        public static void ComSTWrite1BytesLockReg()
        {
            // Passes the single byte at [3] to rf_srix4k_writelockreg, whereas the four-byte
            // variant above uses rf_sri512_writelockreg.
            Int16 iDevice = 0;
            int iResult;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }
            if (Constants.cGbReceData[1] != 0x02)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            iResult = rf_srix4k_writelockreg(iDevice, Constants.cGbReceData[3]);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }

            Constants.nGbRetLen = 1;

            AnswerOK();
        }
        #endregion

        #region 15693卡通信接口
        //15693清点卡指令
        public static void Com15693Inventory()
        {
            // Returns the bytes reported by ISO15693_Inventory; the request carries no parameters.
            Int16 iDevice = 0;
            int iResult;
            byte[] pData = new byte[100];
            Byte pLen = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }
            if (Constants.cGbReceData[1] != 0x01)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            iResult = ISO15693_Inventory(iDevice, ref pData[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pLen;

            AnswerOK();
        }

        //15693静默命令
        public static void Com15693StayQuiet()
        {
            // Length 0x09 covers byte [2] and an eight-byte UID at [3..10]. Unlike most ISO 15693
            // handlers here, it has no model byte.
            Int16 iDevice = 0;
            int iResult;
            byte[] pUID = new byte[8];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x09)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            for (int i = 0; i < 8; i++)
            {
                pUID[i] = Constants.cGbReceData[3 + i];
            }

            iResult = ISO15693_Stay_Quiet(iDevice, ref pUID[0]);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            Constants.nGbRetLen = 1;

            AnswerOK();
        }

        //15693选卡指令
        public static void Com15693Select()
        {
            // Same layout as Com15693StayQuiet: eight UID bytes at [3..10] and a status-only
            // reply.
            Int16 iDevice = 0;
            int iResult;
            byte[] pUID = new byte[8];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x09)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            for (int i = 0; i < 8; i++)
            {
                pUID[i] = Constants.cGbReceData[3 + i];
            }

            iResult = ISO15693_Select(iDevice, ref pUID[0]);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }

            Constants.nGbRetLen = 1;
            AnswerOK();
        }

        //15693硬复位指令
        public static void Com15693ResetToReady()
        {
            // Length 0x0A covers byte [2], the model at [3] and the UID at [4..11]. The AFI and
            // DSFID lock handlers, the EAS handlers and Com15693GetSysInfo use this same layout.
            Int16 iDevice = 0;
            int iResult;
            Byte model = 0x02;
            byte[] pUID = new byte[8];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x0A)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            model = Constants.cGbReceData[3];

            for (int i = 0; i < 8; i++)
            {
                pUID[i] = Constants.cGbReceData[4 + i];
            }

            iResult = ISO15693_Reset_To_Ready(iDevice, model, ref pUID[0]);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }

            Constants.nGbRetLen = 1;
            AnswerOK();
        }

        //15693读卡块
        public static void Com15693Read()
        {
            // Reads number blocks starting at block. Length 0x0C covers byte [2], the model at
            // [3], the UID at [4..11], the start block at [12] and the count at [13].
            Int16 iDevice = 0;
            int iResult;
            Byte model = 0x02;
            byte[] pData = new byte[100];
           
            Byte pLen = 0x00;
            Byte block;
            Byte number;
            byte[] pUID = new byte[8];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x0C)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            model = Constants.cGbReceData[3];

            for (int i = 0; i < 8; i++)
            {
                pUID[i] = Constants.cGbReceData[4 + i];
            }

            block = Constants.cGbReceData[12];
            number = Constants.cGbReceData[13];
            if (number == 0)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            iResult = ISO15693_Read(iDevice, model, ref pUID[0], block, number, ref pData[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            // Returned data starts at [4], over the model and UID, which were copied out first.
            // The byte count comes from the library's pLen.
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pLen;

            AnswerOK();
        }

        //15693写卡块
        public static void Com15693Write()
        {
            // Writes four bytes to one block. Length 0x0F (15) covers byte [2], the model, eight
            // UID bytes, the block number at [12] and the data at [13..16].
            Int16 iDevice = 0;
            int iResult;
            Byte model = 0x02;

            byte[] pData = new byte[4];
            Byte block;
            byte[] pUID = new byte[8];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x0F)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            model = Constants.cGbReceData[3];

            for (int i = 0; i < 8; i++)
            {
                pUID[i] = Constants.cGbReceData[4 + i];
            }

            block = Constants.cGbReceData[12];

            for (int i = 0; i < 4; i++)
            {
                pData[i] = Constants.cGbReceData[13 + i];
            }

            iResult = ISO15693_Write(iDevice, model, ref pUID[0], block, ref pData[0]);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            Constants.nGbRetLen = 1;

            AnswerOK();
        }

        //15693写卡块加锁
        public static void Com15693LockBlock()
        {
            // Length 0x0B covers byte [2], the model, the UID and the block number at [12].
            Int16 iDevice = 0;
            int iResult;
            Byte model = 0x02;
            Byte block;
            byte[] pUID = new byte[8];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x0B)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            model = Constants.cGbReceData[3];

            for (int i = 0; i < 8; i++)
            {
                pUID[i] = Constants.cGbReceData[4 + i];
            }

            block = Constants.cGbReceData[12];

            iResult = ISO15693_Lock_Block(iDevice, model, ref pUID[0], block);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            Constants.nGbRetLen = 1;

            AnswerOK();
        }

        //15693写应用ID
        public static void Com15693WriteAFI()
        {
            // Same 0x0B layout as Com15693LockBlock, with the AFI byte at [12] in place of a block
            // number.
            Int16 iDevice = 0;
            int iResult;
            Byte model = 0x02;
            Byte AFI = 0x00;
            byte[] pUID = new byte[8];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x0B)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            model = Constants.cGbReceData[3];

            for (int i = 0; i < 8; i++)
            {
                pUID[i] = Constants.cGbReceData[4 + i];
            }

            AFI = Constants.cGbReceData[12];
            iResult = ISO15693_Write_AFI(iDevice, model, ref pUID[0], AFI);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            Constants.nGbRetLen = 1;

            AnswerOK();
        }

        //15693AFI加锁
        public static void Com15693LockAFI()
        {
            // Uses the 0x0A layout, with the model at [3] and the UID at [4..11], and returns only
            // a status.
            Int16 iDevice = 0;
            int iResult;
            Byte model = 0x02;
            byte[] pUID = new byte[8];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x0A)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            model = Constants.cGbReceData[3];

            for (int i = 0; i < 8; i++)
            {
                pUID[i] = Constants.cGbReceData[4 + i];
            }

            iResult = ISO15693_Lock_AFI(iDevice, model, ref pUID[0]);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            Constants.nGbRetLen = 1;

            AnswerOK();
        }

        //15693写数据堆栈表格式ID
        public static void Com15693WriteDSFID()
        {
            // Same 0x0B layout as Com15693WriteAFI, with the DSFID byte at [12].
            Int16 iDevice = 0;
            int iResult;
            Byte model = 0x02;
            Byte DSFID = 0x00;
            byte[] pUID = new byte[8];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x0B)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            model = Constants.cGbReceData[3];

            for (int i = 0; i < 8; i++)
            {
                pUID[i] = Constants.cGbReceData[4 + i];
            }

            DSFID = Constants.cGbReceData[12];
            iResult = ISO15693_Write_DSFID(iDevice, model, ref pUID[0], DSFID);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            Constants.nGbRetLen = 1;

            AnswerOK();
        }

        //15693数据堆栈表格式ID加锁
        public static void Com15693LockDSFID()
        {
            // Same 0x0A layout and status-only reply as Com15693LockAFI.
            Int16 iDevice = 0;
            int iResult;
            Byte model = 0x02;
            byte[] pUID = new byte[8];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x0A)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            model = Constants.cGbReceData[3];

            for (int i = 0; i < 8; i++)
            {
                pUID[i] = Constants.cGbReceData[4 + i];
            }

            iResult = ISO15693_Lock_DSFID(iDevice, model, ref pUID[0]);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            Constants.nGbRetLen = 1;

            AnswerOK();
        }

        //15693获取系统信息
        public static void Com15693GetSysInfo()
        {
            // Uses the 0x0A layout and returns the information bytes the library reports. model
            // starts at 0x00 here but is replaced by byte [3] before use.
            Int16 iDevice = 0;
            int iResult;
            Byte model = 0x00;
            byte[] pData = new byte[100];
            byte[] pUID = new byte[8];
            Byte pLen = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x0A)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            model = Constants.cGbReceData[3];

            for (int i = 0; i < 8; i++)
            {
                pUID[i] = Constants.cGbReceData[4 + i];
            }

            iResult = ISO15693_Get_System_Information(iDevice, model, ref pUID[0], ref pData[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pLen;

            AnswerOK();
        }

        ///15693获取块状态
        public static void Com15693GetBlockSecurity()
        {
            // Same layout as Com15693Read (length 0x0C, start block at [12], count at [13]), with
            // the same rejection of a zero count; its buffer is 300 bytes instead of 100.
            Int16 iDevice = 0;
            int iResult;
            Byte model = 0x02;
            byte[] pData = new byte[300];
            
            Byte pLen = 0x00;
            Byte block;
            Byte number;
            byte[] pUID = new byte[8];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x0C)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            model = Constants.cGbReceData[3];

            for (int i = 0; i < 8; i++)
            {
                pUID[i] = Constants.cGbReceData[4 + i];
            }

            block = Constants.cGbReceData[12];
            number = Constants.cGbReceData[13];
            if (number == 0)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            iResult = ISO15693_Get_Block_Security(iDevice, model, ref pUID[0], block, number, ref pData[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pLen;

            AnswerOK();
        }

        //15693 ICODE卡设置EAS标志
        public static void ComICodeSetEAS()
        {
            // Uses the 0x0A layout, calls ISO15693_SET_EAS_ICODE and returns only a status.
            Int16 iDevice = 0;
            int iResult;
            Byte model = 0x02;
            byte[] pUID = new byte[8];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x0A)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            model = Constants.cGbReceData[3];

            for (int i = 0; i < 8; i++)
            {
                pUID[i] = Constants.cGbReceData[4 + i];
            }
            iResult = ISO15693_SET_EAS_ICODE(iDevice, model, ref pUID[0]);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            Constants.nGbRetLen = 1;

            AnswerOK();
        }

        //15693 ICODE卡复位EAS标志
        public static void ComICodeResetEAS()
        {
            // Uses the 0x0A layout, calls ISO15693_RESET_EAS_ICODE and returns only a status.
            Int16 iDevice = 0;
            int iResult;
            Byte model = 0x02;
            byte[] pUID = new byte[8];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x0A)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            model = Constants.cGbReceData[3];

            for (int i = 0; i < 8; i++)
            {
                pUID[i] = Constants.cGbReceData[4 + i];
            }
            iResult = ISO15693_RESET_EAS_ICODE(iDevice, model, ref pUID[0]);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            Constants.nGbRetLen = 1;

            AnswerOK();
        }

        //15693 ICODE卡EAS标志加锁
        public static void ComICodeLockEAS()
        {
            // Uses the 0x0A layout, calls ISO15693_LOCK_EAS_ICODE and returns only a status.
            Int16 iDevice = 0;
            int iResult;
            Byte model = 0x02;
            byte[] pUID = new byte[8];

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x0A)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            model = Constants.cGbReceData[3];

            for (int i = 0; i < 8; i++)
            {
                pUID[i] = Constants.cGbReceData[4 + i];
            }
            iResult = ISO15693_LOCK_EAS_ICODE(iDevice, model, ref pUID[0]);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            Constants.nGbRetLen = 1;

            AnswerOK();
        }

        //15693 ICODE卡EAS报警
        public static void ComICodeEASAlarm()
        {
            // Uses the 0x0A layout, but unlike the other EAS handlers it returns the bytes the
            // library reports.
            Int16 iDevice = 0;
            int iResult;
            Byte model = 0x02;
            byte[] pUID = new byte[8];

            byte[] pData = new byte[100];
            Byte pLen = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x0A)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            model = Constants.cGbReceData[3];

            for (int i = 0; i < 8; i++)
            {
                pUID[i] = Constants.cGbReceData[4 + i];
            }
            iResult = ISO15693_EAS_ALARM_ICODE(iDevice, model, ref pUID[0], ref pData[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pLen;

            AnswerOK();
        }
        #endregion

        #region SAM接口

        //复位SAM卡
        public static void ComSAMReset()
        {
            // Runs two steps: rf_init_sam with the byte at [3], then rf_sam_rst. The reset is
            // tried only after initialisation succeeds, and the bytes it reports are returned.
            Int16 iDevice = 0;
            int iResult;
            Byte bound = 0x00;
            byte[] pData = new byte[100];
           
            Byte pLen = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x02)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            bound = Constants.cGbReceData[3];

            iResult = rf_init_sam(iDevice, bound);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }

            iResult = rf_sam_rst(iDevice, ref pData[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pLen;

            AnswerOK();

        }
        //SAM卡cos命令
        public static void ComSAMCos()
        {
            // Same command layout as Com14443ACPUCos (command from [3], length byte minus one),
            // but routed to rf_sam_cos.
            Int16 iDevice = 0;
            int iResult;
            byte[] pData = new byte[300];
            
            Byte pMsgLg = 0x00;
            Byte cmdLen = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }
            if (Constants.cGbReceData[1] < 0x01)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            // The check above keeps the subtraction from going below 0, and the length byte is at
            // most 0xFF, so the result fits the byte parameter; 0xFF gives 254.
            cmdLen = (byte)(Constants.cGbReceData[1] - 0x01);

            iResult = rf_sam_cos(iDevice, ref Constants.cGbReceData[3], cmdLen, ref pData[0], ref pMsgLg);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            for (int i = 0; i < pMsgLg; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pMsgLg;

            AnswerOK();
        }

        //增加SAM接口（2014-02-12）
        public static void ComSAMResetNew()
        {
            // Makes a single call to rf_sam_rst2 with the setting byte at [3]; unlike ComSAMReset,
            // there is no separate initialisation call.
            Int16 iDevice = 0;
            int iResult;
            Byte cSetting = 0x00;
            byte[] pData = new byte[100];

            Byte pLen = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x02)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            cSetting = Constants.cGbReceData[3];

            iResult = rf_sam_rst2(iDevice, cSetting, ref pData[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pLen;

            AnswerOK();

        }

        //增加SAM接口（2014-02-12）
        public static void ComSAMCosNew()
        {
            // Like ComSAMCos, but a SAM number comes before the command: [3] holds the number and
            // the command starts at [4], so its length is the length byte minus two.
            Int16 iDevice = 0;
            int iResult;
            byte[] pData = new byte[300];

            Byte pMsgLg = 0x00;
            Byte cmdLen = 0x00;
            Byte cSamNo = 0x00;

            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }
            // A length of 0x02 passes a zero-length command; anything smaller would underflow the
            // subtraction below.
            if (Constants.cGbReceData[1] < 0x02)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }
            cSamNo = Constants.cGbReceData[3]; ;
            cmdLen = (byte)(Constants.cGbReceData[1] - 0x02);

            // The response is copied to [4] on, over the command the library has just read.
            iResult = rf_sam_cos2(iDevice, cSamNo, ref Constants.cGbReceData[4], cmdLen, ref pData[0], ref pMsgLg);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            for (int i = 0; i < pMsgLg; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pMsgLg;

            AnswerOK();
        }
        //增加E7668获取Felica UID（2016-07-18）
        public static void ComGetFelicaUID()
        {
            // Returns the UID bytes reported by rf_felica_get_uid; the request carries no
            // parameters.
            Int16 iDevice = 0;


            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x01)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            int iResult;
            byte[] pData = new byte[260];
            Byte pLen = 0x00; ;

            iResult = rf_felica_get_uid(iDevice, ref pData[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pLen;

            AnswerOK();
        }

        //增加E7668获取获取名片加密UID（2016-07-18）
        public static void ComGetNameCardUID()
        {
            // Passes byte [3] straight to rf_get_namecard_uid as cSamNo and returns the bytes it
            // reports.
            Int16 iDevice = 0;


            if (!bConnectedDevice)
            {
                AnswerErr(Constants.COMM_PORT_NOT_OPEN);
                return;
            }

            if (Constants.cGbReceData[1] != 0x02)
            {
                AnswerErr(Constants.COMM_PARA_ERR);
                return;
            }

            int iResult;
            byte[] pData = new byte[260];
            Byte pLen = 0x00; ;

            iResult = rf_get_namecard_uid(iDevice, Constants.cGbReceData[3], ref pData[0], ref pLen);
            if (iResult != 0)
            {
                AnswerErr(iResult);
                return;
            }
            for (int i = 0; i < pLen; i++)
            {
                Constants.cGbReceData[4 + i] = pData[i];
            }
            Constants.nGbRetLen = 1 + pLen;

            AnswerOK();
        }

          #endregion
        #endregion
        
    }
}

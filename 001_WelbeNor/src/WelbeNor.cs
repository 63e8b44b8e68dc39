/*
 * Runs as a Windows service that hosts a SuperWebSocket server on the address and port from the
 * app settings and turns each text message into a reader command. A message is a hex string
 * starting with the start byte 02. It is decoded into the shared static buffer in Constants,
 * checked for the end byte 03 at the position its length byte gives, and dispatched on its command
 * byte to a ReaderFuns routine. After that routine returns, the text in Constants.strGbRetData is
 * sent back to the same session. Messages without the 02 prefix, longer than 1024 characters, or
 * without the end byte get no reply.
 */
using SuperSocket.SocketBase;
using SuperWebSocket;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration;
using System.Runtime.CompilerServices;
using System.ServiceProcess;
using System.Timers;

namespace WelbeNor
{
    /// <summary>
    /// Process-wide table of frame offsets, command codes and result codes, plus the mutable static
    /// buffers shared by the dispatcher and the reader routines. Because these fields are static,
    /// every session and every service instance in the process sees the same buffers.
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// Byte offsets inside a decoded frame: start byte at 0, length at 1, command at 2, payload
        /// from 3. The dispatcher reads offsets 1 and 2 as literals rather than through these
        /// names, so changing the values here does not move them there.
        /// </summary>
        public const byte COM_FRAME_START = 0;
        public const byte COM_TRANS_COUNT = 1;
        public const byte COM_COMMAND = 2;
        public const byte COM_DATA = 3;
        /// <summary>
        /// Holds the decoded bytes of the current message. The dispatcher accepts at most 1024 hex
        /// characters, which decode to 512 bytes, so it writes only the first half of these 1024
        /// bytes. The buffer is reused for every message and is not cleared between them.
        /// </summary>
        public static byte[] cGbReceData = new byte[0x400];
        public static int nGbRecLen = 0;
        public static int nGbRetLen = 0;
        /// <summary>
        /// After each dispatched command, the dispatcher sends whatever text this field holds to
        /// the requesting session. It starts as an empty string.
        /// </summary>
        public static string strGbRetData = "";
        public static int nExeInsNow = 0;
        /// <summary>
        /// Command codes carried in frame byte 2. Some of them share a value: COMM_PA_OUT_SET and
        /// COMM_GET_DLL_VER are both 6, and COMM_PB_OUT_SET and COMM_CLOSE_PORT are both 7. A frame
        /// with one of these codes therefore cannot be told apart by its code alone. Codes written
        /// in decimal, such as 20, 30 or 40, belong to the same single-byte range as the hex ones.
        /// </summary>
        public const byte COMM_MODULE_LOGIN_ON = 0;
        public const byte COMM_SET_MCU_IDLE = 4;
        public const byte COMM_CONTROL_ANTENNA = 5;
        public const byte COMM_PA_OUT_SET = 6;
        public const byte COMM_PB_OUT_SET = 7;
        public const byte COMM_GET_DLL_VER = 6;
        public const byte COMM_CLOSE_PORT = 7;
        public const byte COMM_PA_OUT_CLR = 8;
        public const byte COMM_PB_OUT_CLR = 9;
        public const byte COMM_PA_DRAIN_OPEN = 10;
        public const byte COMM_PB_DRAIN_OPEN = 11;
        public const byte COMM_PA_INPUT = 12;
        public const byte COMM_PB_INPUT = 13;
        public const byte COMM_RS485_MODE = 14;
        public const byte COMM_INSIDE_CARD_CODE = 15;
        public const byte COMM_WRITE_CARD_INTO = 0x10;
        public const byte COMM_READ_CARD_OUT = 0x11;
        public const byte COMM_SET_SELF_SEARCH_CARD = 0x12;
        public const byte COMM_WRITE_MODULE_ID = 0x13;
        public const byte COMM_READ_MODULE_ID = 20;
        public const byte COMM_SET_COM_BPS = 0x15;
        public const byte COMM_READ_HARDWARE_VERSION = 0x16;
        public const byte COMM_READ_SEARIAL_NUMBER = 0x17;
        public const byte COMM_WRITE_SEARIAL_NUMBER = 0x18;
        public const byte COMM_RESET_SAM_2 = 0x19;
        public const byte COMM_SAM_COS_2 = 0x1a;
        public const byte COMM_CONTROL_GREEN_LED = 0x1b;
        public const byte COMM_CONTROL_YELLOW_LED = 0x1c;
        public const byte COMM_CONTROL_BUZZER = 0x1d;
        public const byte COMM_CONTROL_CLR_KEY = 30;
        public const byte COMM_CONTROL_DAT_DISPLAY = 0x1f;
        public const byte COMM_MIFARE_SEARCH_CARD = 0x20;
        public const byte COMM_READ_BLOCK = 0x21;
        public const byte COMM_READ_SECTOR = 0x22;
        public const byte COMM_WRITE_BLOCK = 0x23;
        public const byte COMM_INIT_PURSE = 0x24;
        public const byte COMM_READ_PURSE = 0x25;
        public const byte COMM_INC_VALUE = 0x26;
        public const byte COMM_DEC_VALUE = 0x27;
        public const byte COMM_BAK_PURSE = 40;
        public const byte COMM_CARD_HALT = 0x29;
        public const byte COMM_LOAD_KEY_AB = 0x2a;
        public const byte COMM_READ_EEPROM = 0x2b;
        public const byte COMM_WRITE_EEPROM = 0x2c;
        public const byte COMM_HALT_ULTRA_LIGHT = 50;
        public const byte COMM_SEL_ULTRA_LIGHT = 0x33;
        public const byte COMM_READ_ULTRA_LIGHT = 0x34;
        public const byte COMM_WRITE_ULTRA_LIGHT = 0x35;
        public const byte COMM_SET_SAM_BPS = 0x36;
        public const byte COMM_RET_SAM = 0x37;
        public const byte COMM_SAM_COS = 0x38;
        public const byte COMM_SAM_CONFIGE = 0x39;
        public const byte COMM_SET_TYPE_AB_OTHER = 0x3a;
        public const byte COMM_RET_TYPE_B_CPU = 0x3b;
        public const byte COMM_TYPE_B_CPU_COS = 60;
        public const byte COMM_TYPE_B_CPU_HALT = 0x3d;
        public const byte COMM_SEARCH_AT88RF020 = 0x3e;
        public const byte COMM_CHECK_AT88RF020_KEY = 0x3f;
        public const byte COMM_READ_AT88RF020_BLOCK = 0x40;
        public const byte COMM_WRITE_AT88RF020_BLOCK = 0x41;
        public const byte COMM_AT88RF020_LOCK = 0x42;
        public const byte COMM_AT88RF020_COUNT = 0x43;
        public const byte COMM_AT88RF020_HALT = 0x44;
        public const byte COMM_MIFARE1_CONFIG_RESTORE = 0x45;
        public const byte COMM_MIFARE1_PCD_REQUEST = 70;
        public const byte COMM_MIFARE1_PCD_ANTICOLL = 0x47;
        public const byte COMM_MIFARE1_PCD_SELECT = 0x48;
        public const byte COMM_AUTHENTICATION1 = 0x49;
        public const byte COMM_AUTHENTICATION2 = 0x4a;
        public const byte COMM_PCD_READ_BLOCK = 0x4b;
        public const byte COMM_PCD_WRITE_BLOCK = 0x4c;
        public const byte COMM_PCD_INIT_PURSE = 0x4d;
        public const byte COMM_PCD_READ_PURSE = 0x4e;
        public const byte COMM_PCD_DEC_VALUE = 0x4f;
        public const byte COMM_PCD_INC_VALUE = 80;
        public const byte COMM_PCD_RESTORE = 0x51;
        public const byte COMM_PCD_TRANSFER = 0x52;
        public const byte COMM_PCD_TYPEA_HIGH_RST = 0x53;
        public const byte COMM_PCD_TYPEA_HIGH_COS = 0x54;
        public const byte COMM_PCD_TYPEB_ATTRIB = 0x55;
        public const byte COMM_READ_TIME = 0x56;
        public const byte COMM_WRITE_TIME = 0x57;
        public const byte COMM_VALUE_SUM_READ = 0x58;
        public const byte COMM_VALUE_SUM_WRITE = 0x59;
        public const byte COMM_FLASH_AT45_READ = 90;
        public const byte COMM_FLASH_AT45_WRITE = 0x5b;
        public const byte COMM_CHANGE_KEY = 0x5c;
        public const byte COMM_TYPE_B_ST_SELECT = 0x60;
        public const byte COMM_TYPE_B_ST_COMPLETION = 0x61;
        public const byte COMM_TYPE_B_READ_SR176 = 0x62;
        public const byte COMM_TYPE_B_WRITE_SR176 = 0x63;
        public const byte COMM_TYPE_B_PROTECT_SR176 = 100;
        public const byte COMM_TYPE_B_READ_SRIX4K = 0x65;
        public const byte COMM_TYPE_B_WRITE_SRIX4K = 0x66;
        public const byte COMM_TYPE_B_AUATHENTICATE_SRIX4K = 0x67;
        public const byte COMM_TYPE_B_GET_UID_SRIX4K = 0x68;
        public const byte COMM_TYPE_B_LOCK_SRIX4K = 0x69;
        public const byte COMM_CARD_LIGHT = 0x6a;
        public const byte COMM_CARD_CL_DESELECT = 0x6b;
        public const byte COMM_TYPE_B_LOCK_SRI512 = 0x6c;
        public const byte COMM_ISO15693_COMMMAND = 0x6d;
        public const byte COMM_ISO15693_Inventory = 0x70;
        public const byte COMM_ISO15693_Stay_Quiet = 0x71;
        public const byte COMM_ISO15693_Select = 0x72;
        public const byte COMM_ISO15693_Reset_Ready = 0x73;
        public const byte COMM_ISO15693_Read = 0x74;
        public const byte COMM_ISO15693_Write = 0x75;
        public const byte COMM_ISO15693_Lock_Block = 0x76;
        public const byte COMM_ISO15693_Write_AFI = 0x77;
        public const byte COMM_ISO15693_Lock_AFI = 120;
        public const byte COMM_ISO15693_Write_DSFID = 0x79;
        public const byte COMM_ISO15693_Lock_DSFID = 0x7a;
        public const byte COMM_ISO15693_Get_System_Info = 0x7b;
        public const byte COMM_ISO15693_Get_Block_Security = 0x7c;
        public const byte COMM_ISO15693_SET_EAS_ICODE = 0x7d;
        public const byte COMM_ISO15693_RESET_EAS_ICODE = 0x7e;
        public const byte COMM_ISO15693_LOCK_EAS_ICODE = 0x7f;
        public const byte COMM_ISO15693_EAS_ALARM_ICODE = 0x80;
        public const byte COMM_FELICA_GET_UID = 0x81;
        public const byte COMM_GET_NAMECARD_UID = 130;
        public const byte COMM_DOWNLOAD_KEY2 = 0x83;
        public const byte COMM_AUTHENTICATION3 = 0x84;
        public const byte COMM_ISO15693_Inventorys = 0x85;
        public const byte COMM_NFC_TYPE2_Select_Sector = 0x86;
        public const byte COMM_NTAG_Get_Version = 0x87;
        public const byte COMM_NTAG_Ntag_Fast_Read = 0x88;
        public const byte COMM_NTAG_Read_CNT = 0x89;
        public const byte COMM_NTAG_Password_Auth = 0x8a;
        public const byte COMM_NTAG_Read_Signature = 0x8b;
        public const byte COMM_SET_3686KHZ = 0xf1;
        public const byte COMM_PROGRAME_ISP = 0xf2;
        public const byte COMM_PRODUCT_NAME = 0xf3;
        /// <summary>
        /// MI_ result codes use 0 for success and negative numbers for failures. Their values
        /// overlap with the COMM_ error codes below, for example -1 is both MI_NOTAGERR and
        /// COMM_CMD_ERR, so a bare number does not show which scheme it comes from.
        /// </summary>
        public const int MI_OK = 0;
        public const int MI_NOTAGERR = -1;
        public const int MI_CRCERR = -2;
        public const int MI_EMPTY = -3;
        public const int MI_AUTHERR = -4;
        public const int MI_PARITYERR = -5;
        public const int MI_CODEERR = -6;
        public const int MI_SERNRERR = -7;
        public const int MI_NOTAUTHERR = -8;
        public const int MI_BITCOUNTERR = -9;
        public const int MI_BYTECOUNTERR = -10;
        public const int MI_WRITEERR = -11;
        public const int MI_COLLERR = -12;
        public const int MI_OTHER_ERR = -13;
        public const int MI_ANTICOLLERR = -14;
        public const int MI_SELECTERR = -15;
        public const int MI_LOAD_PROTOCOL_ERROR = -16;
        public const int MI_INPUT_PARA_ERROR = -17;
        public const int MI_RESET_ERR = -18;
        public const int MI_LPCD_CMD_ERR = -19;
        public const int MI_LPCD_RESTORE_ERR = -20;
        public const int MI_HALT_ERR = -21;
        public const int MI_PPS_ERR = -22;
        public const int MI_OVERFLOW_ERR = -23;
        public const int MI_RESETERR = -24;
        public const int MI_ACCESSTIMEOUT = -25;
        public const int MI_PARA_ERR = -99;
        public const int MI_COM_ERR = -100;
        /// <summary>
        /// Second scheme of negative error codes. The dispatcher passes COMM_PARA_ERR (-2) to
        /// AnswerErr when a frame's command byte has no case.
        /// </summary>
        public const int COMM_CMD_ERR = -1;
        public const int COMM_PARA_ERR = -2;
        public const int FAULT3 = -3;
        public const int FAULT4 = -4;
        public const int COMM_INIT_PROTOCOL_TYPE_ERR = -9;
        public const int COMM_TYPEA_REQUEST_ERR = -10;
        public const int COMM_TYPEA_ANTICOLL_ERR = -11;
        public const int COMM_TYPEA_SELECT_ERR = -12;
        public const int COMM_TYPEA_HALT_ERR = -13;
        public const int COMM_TYPEA_AUTH_ERR = -14;
        public const int COMM_TYPEA_DOWNLOADKEY_ERR = -15;
        public const int COMM_TYPEA_READ_ERR = -16;
        public const int COMM_TYPEA_WRITE_ERR = -17;
        public const int COMM_TYPEA_INI_VALUE_ERR = -18;
        public const int COMM_TYPEA_DEC_VALUE_ERR = -19;
        public const int COMM_TYPEA_INC_VALUE_ERR = -20;
        public const int COMM_TYPEA_READ_VALUE_ERR = -21;
        public const int COMM_TYPEA_VALUE_TRANSFER_ERR = -22;
        public const int COMM_TYPEA_VALUE_RESTOR_ERR = -23;
        public const int COMM_15693_INVENTORY_ERR = -24;
        public const int COMM_15693_STAY_QUIET_ERR = -25;
        public const int COMM_15693_SELECT_ERR = -26;
        public const int COMM_15693_RESET_TO_READY_ERR = -27;
        public const int COMM_15693_READ_ERR = -28;
        public const int COMM_15693_WRITE_BLOCK_ERR = -29;
        public const int COMM_15693_LOCK_BLOCK_ERR = -30;
        public const int COMM_15693_WRITE_AFI_ERR = -31;
        public const int COMM_15693_LOCK_AFI_ERR = -32;
        public const int COMM_15693_WRITE_DSFID_ERR = -33;
        public const int COMM_15693_LOCK_DSFID_ERR = -34;
        public const int COMM_15693_GET_SYSINFORMATION_ERR = -35;
        public const int COMM_15693_GET_BLOCK_SECURITY_ERR = -36;
        public const int COMM_TYPEB_ST_SRI_SELECT_ERR = -37;
        public const int COMM_TYPEB_ST_SR176_READ_ERR = -38;
        public const int COMM_TYPEB_ST_SR176_WRITE_ERR = -39;
        public const int COMM_TYPEB_ST_SR176_PROTECT_ERR = -40;
        public const int COMM_TYPEB_ST_COMPLETION_SR_ERR = -41;
        public const int COMM_TYPEB_ST_READ_SRI4K_ERR = -42;
        public const int COMM_TYPEB_ST_WRITE_SRI4K_ERR = -43;
        public const int COMM_TYPEB_ST_AUTH_SRI4K_ERR = -44;
        public const int COMM_TYPEB_ST_GETUID_SRI4K_ERR = -45;
        public const int COMM_TYPEB_ST_PROTECT_SRI4K_ERR = -46;
        public const int COMM_ISO14443_4_DESELECT_ERR = -47;
        public const int COMM_TYPEA_UL_ANTICOLL_ERR = -48;
        public const int COMM_TYPEA_UL_WRITE_ERR = -49;
        public const int COMM_TYPEB_HALT_ERR = -50;
        public const int COMM_TYPEB_CPU_RESET_ERR = -51;
        public const int COMM_TYPEA_CPU_RESET_ERR = -52;
        public const int COMM_TYPEAB_CPU_COS_ERR = -53;
        public const int COMM_TYPEB_020_CHECK_ERR = -54;
        public const int COMM_TYPEB_020_READ_ERR = -55;
        public const int COMM_TYPEB_020_WRITE_ERR = -56;
        public const int COMM_TYPEB_020_LOCK_ERR = -57;
        public const int COMM_TYPEB_020_COUNT_ERR = -58;
        public const int COMM_TYPEB_020_DESELECT_ERR = -59;
        public const int COMM_15693_SET_EAS_ICODE_ERR = -60;
        public const int COMM_15693_RESET_EAS_ICODE_ERR = -61;
        public const int COMM_15693_LOCK_EAS_ICODE_ERR = -62;
        public const int COMM_15693_EAS_ALARM_ICODE_ERR = -63;
        public const int COMM_FELICA_POLLING_ERR = -64;
        public const int COMM_INIT_DEVICE_NUMBER_ERR = -65;
        public const int COMM_GET_DEVICE_NUMBER_ERR = -66;
        public const int COMM_TYPEB_ST_PROTECT_SRI512_ERR = -67;
        public const int COMM_READ_DEVICE_SERIAL_NUMBER_ERR = -68;
        public const int COMM_GET_NAMECARD_UID_ERR = -69;
        public const int COMM_SAM_SET_BOUND_ERR = -70;
        public const int COMM_SAM_RST_ERR = -71;
        public const int COMM_SAM_COS_ERR = -72;
        public const int COMM_NFC_TYPE2_SELECT_SECTOR_ERR = -73;
        public const int COMM_NTAG_READ_VERSION_ERR = -74;
        public const int COMM_NTAG_FAST_READ_ERR = -75;
        public const int COMM_NTAG_READ_CNT_ERR = -76;
        public const int COMM_NTAG_PWD_AUTH_ERR = -77;
        public const int COMM_NTAG_READ_SIGNATURE_ERR = -78;
        public const int COMM_EEPROM_WRITE_ERR = -98;
        /// <summary>
        /// FAULT99 and COMM_PORT_NOT_OPEN repeat the values of MI_PARA_ERR (-99) and MI_COM_ERR
        /// (-100).
        /// </summary>
        public const int FAULT99 = -99;
        public const int COMM_PORT_NOT_OPEN = -100;
        public const int FAULT_RC6XX_RESET_ERR = -101;
    }

    /// <summary>
    /// Windows service that owns the WebSocket server. The server is created and started in OnStart
    /// and stopped in OnStop. Its message handler is the only shown code that reads frames and
    /// chooses the reader routine.
    /// </summary>
    public class WelbeNor : ServiceBase
    {
        // Methods
        public WelbeNor()
        {
            // InitializeComponent creates the components container that Dispose later releases.
            this.InitializeComponent();
        }

        /// <summary>
        /// Builds the server from configuration, attaches the three session handlers and then
        /// starts listening. Each failure throws, so the service controller reports a failed start
        /// instead of leaving a service running without a listener.
        /// </summary>
        protected override void OnStart(string[] args)
        {
            // AppSettings returns null for a missing key. int.Parse then throws
            // ArgumentNullException for a missing port or FormatException for a non-numeric one,
            // and either exception aborts the start before Setup runs.
            string ip = ConfigurationManager.AppSettings["APWebSocketIP"];
            string port = ConfigurationManager.AppSettings["APWebSocketPort"];
            this.server = new WebSocketServer();
            if (!this.server.Setup(ip, int.Parse(port), null, null, null, null, null))
            {
                throw new ConfigurationErrorsException("APWebSocketIP/APWebSocketPort " + ip + ":" + port + " is not a valid address");
            }
            // Handlers are attached before Start so that the first connection and the first
            // message already reach them.
            this.server.NewSessionConnected += new SessionHandler<WebSocketSession>(this.server_NewSessionConnected);
            this.server.SessionClosed += new SessionHandler<WebSocketSession, CloseReason>(this.server_SessionClosed);
            this.server.NewMessageReceived += new SessionHandler<WebSocketSession, string>(this.server_NewMessageReceived);
            // Start returns false when the server cannot begin listening on the configured
            // endpoint, for example when the port is already taken.
            if (!this.server.Start())
            {
                throw new InvalidOperationException("The WebSocket server could not listen on " + ip + ":" + port);
            }
        }

        protected override void OnStop()
        {
            // The server is still null if OnStart never reached its constructor, for example when
            // the service stops after a start that failed at that point.
            if (this.server != null)
            {
                this.server.Stop();
            }
        }

        /// <summary>
        /// Despite its name, this method adds nothing up: it repeats the dispatcher's end-marker
        /// test. It reads the length at index 1 of the shared buffer and returns true when the byte
        /// at index length + 2 equals 3. With length 2, for example, it tests index 4. It is only
        /// meaningful after a message has been decoded into the buffer.
        /// </summary>
        protected bool nCheckSum()
        {
            byte length = Constants.cGbReceData[1];
            // The length is a byte, so the highest index tested is 257, which is still inside the
            // 1024-byte buffer.
            if (Constants.cGbReceData[length + 2] == 3)
            {
                return true;
            }
            return false;
        }

        // Sessions deliver their messages on their own threads, and every command shares the static
        // frame buffer and reply text, so one message is handled at a time.
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void server_NewMessageReceived(WebSocketSession session, string value)
        {
            // The first two characters must be "02", the hex form of the start byte 0x02. Any
            // other prefix is ignored without a reply. Substring(0, 2) requires the message to
            // have at least two characters.
            if (value.Substring(0, 2) == "02")
            {
                int i;
                // 0x400 is 1024 characters, which is at most 512 decoded bytes. Longer messages
                // are dropped silently, which keeps decoding within the buffer.
                if (value.Length > 0x400)
                {
                    return;
                }
                // Each pair of hex digits becomes one byte, and a trailing odd character is
                // ignored. For example, "0202050103" decodes to 02 02 05 01 03 at indices 0 to 4.
                // Convert.ToByte with base 16 throws FormatException on a pair that is not hex.
                for (i = 0; i < (value.Length / 2); i++)
                {
                    Constants.cGbReceData[i] = Convert.ToByte(value.Substring(i * 2, 2), 0x10);
                }
                // The end marker must sit at index length + 2, so the length counts the command
                // byte plus the payload. Tracing "0202050103": the length is 2, index 4 holds 03,
                // so the frame passes, the command is 05 and the payload is the single byte 01 at
                // index 3.
                byte length = Constants.cGbReceData[1];
                if (Constants.cGbReceData[length + 2] == 3)
                {
                    // The routines take no arguments, so they can only reach this frame through
                    // the shared static buffer. Their reply reaches the client only through
                    // Constants.strGbRetData, which is sent after the switch.
                    switch (Constants.cGbReceData[2])
                    {
                        case Constants.COMM_CONTROL_ANTENNA:
                            ReaderFuns.ComRfAntenna();
                            break;

                        // Value 6 is also COMM_PA_OUT_SET, and a case value may appear only once,
                        // so a frame with command 6 always runs ComGetLibVer.
                        case Constants.COMM_GET_DLL_VER:
                            ReaderFuns.ComGetLibVer();
                            break;

                        // Value 7 is also COMM_PB_OUT_SET, so a frame with command 7 always runs
                        // ComPortClose.
                        case Constants.COMM_CLOSE_PORT:
                            ReaderFuns.ComPortClose();
                            break;

                        case Constants.COMM_SET_COM_BPS:
                            ReaderFuns.ComPortConnect();
                            break;

                        case Constants.COMM_READ_HARDWARE_VERSION:
                            ReaderFuns.ComGetHwVer();
                            break;

                        case Constants.COMM_READ_SEARIAL_NUMBER:
                            ReaderFuns.ComGetDeviceSnr();
                            break;

                        case Constants.COMM_CONTROL_BUZZER:
                            ReaderFuns.ComRfBeep();
                            break;

                        case Constants.COMM_SET_TYPE_AB_OTHER:
                            ReaderFuns.ComInitType();
                            break;

                        case Constants.COMM_CARD_LIGHT:
                            ReaderFuns.ComRfLight();
                            break;

                        case Constants.COMM_MIFARE_SEARCH_CARD:
                            ReaderFuns.ComRequestCard();
                            break;

                        case Constants.COMM_READ_BLOCK:
                            ReaderFuns.ComM1Read();
                            break;

                        case Constants.COMM_WRITE_BLOCK:
                            ReaderFuns.ComM1Write();
                            break;

                        case Constants.COMM_INIT_PURSE:
                            ReaderFuns.ComM1InitValue();
                            break;

                        case Constants.COMM_INC_VALUE:
                            ReaderFuns.ComM1IncValue();
                            break;

                        case Constants.COMM_DEC_VALUE:
                            ReaderFuns.ComM1DecValue();
                            break;

                        case Constants.COMM_READ_PURSE:
                            ReaderFuns.ComM1ReadValue();
                            break;

                        case Constants.COMM_BAK_PURSE:
                            ReaderFuns.ComM1BackupValue();
                            break;

                        case Constants.COMM_CARD_HALT:
                            ReaderFuns.ComRfHalt();
                            break;

                        case Constants.COMM_RET_TYPE_B_CPU:
                            ReaderFuns.Com14443BCPURst();
                            break;

                        case Constants.COMM_PCD_TYPEA_HIGH_RST:
                            ReaderFuns.Com14443ACPURst();
                            break;

                        case Constants.COMM_PCD_TYPEA_HIGH_COS:
                            ReaderFuns.Com14443ACPUCos();
                            break;

                        case Constants.COMM_SEL_ULTRA_LIGHT:
                            ReaderFuns.ComULRequestCard();
                            break;

                        case Constants.COMM_READ_ULTRA_LIGHT:
                            ReaderFuns.ComULRead();
                            break;

                        case Constants.COMM_WRITE_ULTRA_LIGHT:
                            ReaderFuns.ComULWrite();
                            break;

                        case Constants.COMM_NFC_TYPE2_Select_Sector:
                            ReaderFuns.ComNFC2SelectSector();
                            break;

                        case Constants.COMM_NTAG_Get_Version:
                            ReaderFuns.ComNtagGetVer();
                            break;

                        case Constants.COMM_NTAG_Ntag_Fast_Read:
                            ReaderFuns.ComNtagFastRead();
                            break;

                        case Constants.COMM_NTAG_Read_CNT:
                            ReaderFuns.ComNtagReadCNT();
                            break;

                        case Constants.COMM_NTAG_Password_Auth:
                            ReaderFuns.ComNtagPwdAuth();
                            break;

                        case Constants.COMM_NTAG_Read_Signature:
                            ReaderFuns.ComNtagReadSignature();
                            break;

                        case Constants.COMM_TYPE_B_ST_SELECT:
                            ReaderFuns.ComStSelect();
                            break;

                        case Constants.COMM_TYPE_B_ST_COMPLETION:
                            ReaderFuns.ComStCompletion();
                            break;

                        case Constants.COMM_TYPE_B_GET_UID_SRIX4K:
                            ReaderFuns.ComSTGetUID();
                            break;

                        case Constants.COMM_TYPE_B_READ_SRIX4K:
                            ReaderFuns.ComSTRead();
                            break;

                        case Constants.COMM_TYPE_B_WRITE_SRIX4K:
                            ReaderFuns.ComSTWrite();
                            break;

                        case Constants.COMM_TYPE_B_LOCK_SRI512:
                            ReaderFuns.ComSTWrite4BytesLockReg();
                            break;

                        case Constants.COMM_TYPE_B_LOCK_SRIX4K:
                            ReaderFuns.ComSTWrite1BytesLockReg();
                            break;

                        case Constants.COMM_ISO15693_Inventory:
                            ReaderFuns.Com15693Inventory();
                            break;

                        case Constants.COMM_ISO15693_Stay_Quiet:
                            ReaderFuns.Com15693StayQuiet();
                            break;

                        case Constants.COMM_ISO15693_Select:
                            ReaderFuns.Com15693Select();
                            break;

                        case Constants.COMM_ISO15693_Reset_Ready:
                            ReaderFuns.Com15693ResetToReady();
                            break;

                        case Constants.COMM_ISO15693_Read:
                            ReaderFuns.Com15693Read();
                            break;

                        case Constants.COMM_ISO15693_Write:
                            ReaderFuns.Com15693Write();
                            break;

                        case Constants.COMM_ISO15693_Lock_Block:
                            ReaderFuns.Com15693LockBlock();
                            break;

                        case Constants.COMM_ISO15693_Write_AFI:
                            ReaderFuns.Com15693WriteAFI();
                            break;

                        case Constants.COMM_ISO15693_Lock_AFI:
                            ReaderFuns.Com15693LockAFI();
                            break;

                        case Constants.COMM_ISO15693_Write_DSFID:
                            ReaderFuns.Com15693WriteDSFID();
                            break;

                        case Constants.COMM_ISO15693_Lock_DSFID:
                            ReaderFuns.Com15693LockDSFID();
                            break;

                        case Constants.COMM_ISO15693_Get_System_Info:
                            ReaderFuns.Com15693GetSysInfo();
                            break;

                        case Constants.COMM_ISO15693_Get_Block_Security:
                            ReaderFuns.Com15693GetBlockSecurity();
                            break;

                        case Constants.COMM_ISO15693_SET_EAS_ICODE:
                            ReaderFuns.ComICodeSetEAS();
                            break;

                        case Constants.COMM_ISO15693_RESET_EAS_ICODE:
                            ReaderFuns.ComICodeResetEAS();
                            break;

                        case Constants.COMM_ISO15693_LOCK_EAS_ICODE:
                            ReaderFuns.ComICodeLockEAS();
                            break;

                        case Constants.COMM_ISO15693_EAS_ALARM_ICODE:
                            ReaderFuns.ComICodeEASAlarm();
                            break;

                        // The SAM operations have two pairs of codes: 0x37 and 0x38 here, and 0x19
                        // and 0x1a below, which go to separate routines.
                        case Constants.COMM_RET_SAM:
                            ReaderFuns.ComSAMReset();
                            break;

                        case Constants.COMM_SAM_COS:
                            ReaderFuns.ComSAMCos();
                            break;

                        case Constants.COMM_RESET_SAM_2:
                            ReaderFuns.ComSAMResetNew();
                            break;

                        case Constants.COMM_SAM_COS_2:
                            ReaderFuns.ComSAMCosNew();
                            break;

                        case Constants.COMM_FELICA_GET_UID:
                            ReaderFuns.ComGetFelicaUID();
                            break;

                        case Constants.COMM_GET_NAMECARD_UID:
                            ReaderFuns.ComGetNameCardUID();
                            break;

                        // Any command byte without a case, including defined codes such as
                        // COMM_MODULE_LOGIN_ON or 0xF1 to 0xF3, gets AnswerErr with COMM_PARA_ERR
                        // (-2). The reply is then sent just as for a handled command.
                        default:
                            ReaderFuns.AnswerErr(Constants.COMM_PARA_ERR);
                            break;
                    }
                    // The reply goes to the session that sent the frame. Because the method is
                    // synchronized, no other message can overwrite strGbRetData between the
                    // routine and this Send. Frames that fail the end-marker test skip this line
                    // and get no reply.
                    session.Send(Constants.strGbRetData);
                }
            }
        }

        /// <summary>
        /// No per-session setup is done; all command state lives in the static fields of Constants
        /// rather than per session.
        /// </summary>
        private void server_NewSessionConnected(WebSocketSession session)
        {
        }

        /// <summary>
        /// Raised by the server when a session ends, whatever the CloseReason.
        /// </summary>
        private void server_SessionClosed(WebSocketSession session, CloseReason value)
        {
            session.Close();
        }

        /// <summary>
        /// Releases the components container created in InitializeComponent before the base
        /// ServiceBase cleanup.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates the container that Dispose releases and sets this instance's ServiceName to
        /// Service1.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            this.ServiceName = "Service1";
        }

        // Fields
        private WebSocketServer server;
        /// <summary>
        /// Created in InitializeComponent and disposed in Dispose; it stays null until
        /// InitializeComponent runs.
        /// </summary>
        private IContainer components;
        private Dictionary<string, List<string>> msgDictionary = new Dictionary<string, List<string>>();
    }
}

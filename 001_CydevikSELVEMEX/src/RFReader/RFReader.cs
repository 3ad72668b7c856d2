/*
 * Wraps an RF reader driver exported from bbappapi.dll and turns each native status into a bool
 * and a message box. The field m_hRFReader is the only state. Open stores the handle from
 * BBRFReaderOpen, and Close resets it to zero only after a successful native close. Most other
 * methods return false at once while the handle is zero. After Open, the ISO 14443 type A, type B
 * and Mifare methods pass the handle and their arguments straight to native calls. Those calls
 * return results by writing into caller arrays, ref variables and marshalled classes.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;



namespace Cydevik.SELVEMEX.RFReader
{
    public class RFReader
    {
        
        /// <summary>
        /// Native reader handle. Zero means not open, and IsOpened and every guarded method test
        /// exactly that value.
        /// </summary>
        private uint m_hRFReader;
        

        //Attrib Enum
        private enum BBRFReader_Attrib
        {
            BB_RFREADER_NOT_SUPPORT = 0x00,
            /// <summary>
            /// These are nibble masks: 0xF0 keeps the high four bits of a byte and 0x0F the low
            /// four, so a byte 0x21 splits into 0x20 and 0x01.
            /// </summary>
            BB_RFREADER_MBLI = 0xF0,
            BB_RFREADER_CID = 0x0F,
        }

        //CardType Enum
        public enum BBRFReader_SCT
        {
            BB_RFREADER_SCT_GEMEASY8000 = 0x00,
            BB_RFREADER_SCT_GEMCOMBI_MPCOS_PRO = 0x02,
            BB_RFREADER_SCT_GEMEASY320000 = 0x03
        }

        //STATUS 
        private const int STATUS_SUCCESS = 0x0000;
        /// <summary>
        /// The wrappers below compare native returns only against zero. Any of these codes, like
        /// any other nonzero value, ends as a message box and a false result.
        /// </summary>
        private const int STATUS_CARD_POWERED_DOWN = (0x15);
        private const int STATUS_CARD_PROTOCOL_ERROR = (0xA1);
        private const int STATUS_CARD_ALREADY_POWERED_UP = (0xA8);
        private const int STATUS_CARD_REMOVED = (0xF7);
        private const int STATUS_CARD_MISSING = (0xFB);
        private const int STATUS_CARD_UNKNOWN_ERROR = (0xFF);
        private const int STATUS_INCORRECT_NUMBER = (0x1B);
        private const int STATUS_EXCHANGE_INTERRUPTED = (0xE5);
        private const int STATUS_ERROR_RETURNED_BY_CARD = (0xE7);
        

        /// <summary>
        /// Reader-to-card members use bits 0–1 and card-to-reader members use bits 2–3, so one
        /// member of each group can be ORed into one value. For example, READER_TO_CARD_424 |
        /// CARD_TO_READER_212 is 0x02 | 0x04 = 0x06.
        /// </summary>
        public enum BitRate
        {
        	READER_TO_CARD_106  = 0x00,
            READER_TO_CARD_212  = 0x01,
            READER_TO_CARD_424  = 0x02,
            READER_TO_CARD_848  = 0x03,
	        /// <summary>
	        /// This member shares the value 0 with READER_TO_CARD_106, so converting a zero BitRate
	        /// to text may yield either name.
	        /// </summary>
	        CARD_TO_READER_106  = 0x00,
            CARD_TO_READER_212  = 0x04,
            CARD_TO_READER_424  = 0x08,
            CARD_TO_READER_848  = 0x0c,
	    };



        /// <summary>
        /// The arrays make this class non-blittable, so the ATQB imports mark it [In, Out] to have
        /// native writes copied back into the object. Sequential layout gives 1 + 4 + 4 + 3 = 12
        /// contiguous bytes.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public class BBRFReader_ATQBResponse
        {
            public Byte Constant;
            /// <summary>
            /// ByValArray with SizeConst embeds exactly four bytes inline. Replacing the array with
            /// a shorter one makes marshalling fail, so fill the existing array instead.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 4)]
            public Byte[] PICC = new byte[4];
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 4)]
            public Byte[] AppData = new byte[4];
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 3)]
            public Byte[] Pro_Info = new byte[3];

            public BBRFReader_ATQBResponse()
            {
                // 0x50 is the first byte of an ISO 14443-B ATQB, so a new object already carries
                // it before any native call writes the other fields.
                Constant = 0x50;
            }

        }

        /// <summary>
        /// Both enum fields marshal as 4-byte ints, which gives an 8-byte blittable block. The
        /// attrib import receives it pinned, by pointer.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public class BBRFReader_BitRate
        {
            public BitRate ReaderToCard;
            public BitRate CardToReader;

            public BBRFReader_BitRate()
            {
                ReaderToCard = BitRate.READER_TO_CARD_106;
                // READER_TO_CARD_106 is 0, the same value as CARD_TO_READER_106, so the default
                // requests the 106 setting in both directions.
                CardToReader = BitRate.READER_TO_CARD_106;
            }   
        }

        //  MIFARE 관련
        [StructLayout(LayoutKind.Sequential)]
        public class BBRFReader_SW
        {
            /// <summary>
            /// With only two byte fields the class is blittable, so it is pinned rather than copied
            /// when passed. That is how the Mifare imports write SW1 and SW2 into the caller's
            /// object without an [Out] attribute.
            /// </summary>
            public Byte SW1, SW2;

            public BBRFReader_SW()
            {
                SW1 = SW2 = 0x00;
            }
        };
        /// <summary>
        /// With default packing, the 4-byte SmartCard_Type plus two bytes marshals as an 8-byte
        /// block. It is blittable too, so native writes reach the caller's object.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public class BBRFReader_Mifare
        {
            public BBRFReader_SCT SmartCard_Type;
            public Byte Authenticate_StateBit;
            public Byte AddressBlock;

            /// <summary>
            /// The constructor leaves every field zero, and zero as a card type is
            /// BB_RFREADER_SCT_GEMEASY8000. Callers therefore set SmartCard_Type explicitly when
            /// they mean another card.
            /// </summary>
            public BBRFReader_Mifare()
            {

            }


        };

        /// <summary>
        /// ReadControllerReg and WriteControllerReg have parameters with these same names, which
        /// hide these fields inside those methods. Register values travel through the caller's
        /// variables.
        /// </summary>
        byte RegAddr = 0;
        byte RegData = 0;

        /// <summary>
        /// This import returns the handle itself rather than a status, and Open treats zero as
        /// failure.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderOpen")]
        private static extern uint _BBRFReaderOpen();

        /// <summary>
        /// The open, close, RF and mode imports return uint, while the protocol imports return int.
        /// In both cases the wrappers count only zero as success.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderClose")]
        private static extern uint _BBRFReaderClose(uint m_hRFReader);

        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderRF_On")]
        private static extern uint _BBRFReaderRF_On(uint m_hRFReader);

        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderRF_Off")]
        private static extern uint _BBRFReaderRF_Off(uint m_hRFReader);

        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderRF_Reset")]
        private static extern uint _BBRFReaderRF_Reset(uint m_hRFReader);


        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderChangeModeType")]
        private static extern uint _BBRFReaderChangeModeType(uint m_hRFReader, uint CardType);

        /// <summary>
        /// CardType is passed by reference, so the native call writes the type straight into the
        /// caller's variable.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderReadModeType")]
        private static extern uint _BBRFReaderReadModeType(uint m_hRFReader, ref uint CardType);


        /// <summary>
        /// Both rates come back through the ref parameters, and the return value is only the
        /// status.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderGetReaderParam")]
        private static extern uint _BBRFReaderGetReaderParam(uint m_hRFReader, ref uint BaudRateA, ref uint BaudRateB);


        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderISO14443_A_RequestALL_A")]
        private static extern int _BBRFReaderISO14443_A_RequestALL_A( uint m_hRFReader, ref uint TG );

        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderISO14443_A_RequestA")]
        private static extern int _BBRFReaderISO14443_A_RequestA( uint m_hRFReader, ref uint TG );

        /// <summary>
        /// A byte array goes across as a pointer to its first element with no length. SN must
        /// therefore already be large enough for whatever the native call writes.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderISO14443_A_Anticollision")]
        private static extern int _BBRFReaderISO14443_A_Anticollision( uint m_hRFReader, uint CLVL, byte[] SN, ref uint COL );
        
        
        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderISO14443_A_Select")]
        private static extern int _BBRFReaderISO14443_A_Select( uint m_hRFReader, uint CLVL, byte[] SN,ref uint SAK );

        
        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderISO14443_A_Halt")]
        private static extern int _BBRFReaderISO14443_A_Halt(uint m_hRFReader);

        
        /// <summary>
        /// ATS is written through its pointer, and ATSSize comes back by reference next to it.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderISO14443_A_RequestForAnswerToSelect")]
        private static extern int _BBRFReaderISO14443_A_RequestForAnswerToSelect(uint m_hRFReader, uint CID, byte[] ATS, ref uint ATSSize);

        
        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderISO14443_A_ProtocolParameterSelection")]
        private static extern int _BBRFReaderISO14443_A_ProtocolParameterSelection( uint m_hRFReader, uint CID, uint BitRate);

        
        /// <summary>
        /// [In, Out] is needed because the ATQB class is not blittable. Without it the marshaller
        /// would copy the object in only, and native writes would not reach the caller.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderISO14443_B_Request_B")]
        private static extern int _BBRFReaderISO14443_B_Request_B(uint m_hRFReader, uint AFI, uint NBSlot, [In, Out] BBRFReader_ATQBResponse ATQB);

        
        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderISO14443_B_RequestALL_B")]
        private static extern int _BBRFReaderISO14443_B_RequestALL_B(uint m_hRFReader, uint AFI, uint NBSlot, [In, Out] BBRFReader_ATQBResponse ATQB);

        
        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderISO14443_B_SlotMarker")]
        private static extern int _BBRFReaderISO14443_B_SlotMarker(uint m_hRFReader, uint NBSlot, [In, Out] BBRFReader_ATQBResponse ATQB);

        
        /// <summary>
        /// The byte[] parameters pass a pointer to the array's bytes. Keep the wrapper's field
        /// arguments in step with this signature.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderISO14443_B_Attrib")]
        private static extern int _BBRFReaderISO14443_B_Attrib(uint m_hRFReader,
                                                       byte[] ATQB_PICC, byte[] ATQB_ProInfo,
                                                       uint CID, BBRFReader_BitRate Bit, ref uint Attrib_Resp);

        
        /// <summary>
        /// Only a PICC array is sent; the wrapper takes it from an ATQB object, so those four bytes
        /// must be filled in first.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderISO14443_B_Halt_B")]
        private static extern int _BBRFReaderISO14443_B_Halt_B(uint m_hRFReader, byte[] ATQB_PICC);


        #region //  ==========> Mifare Command


        /// <summary>
        /// The Mifare classes are passed without ref or [Out]. Being blittable, they are pinned, so
        /// the native call shares both the command fields and the status bytes.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderMifare_Authenticate")]
        private static extern int _BBRFReaderMifare_Authenticate(uint m_hRFReader,
                                            BBRFReader_Mifare Mifare_Authenticate,
                                            BBRFReader_SW Status_SW);

        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderMifare_Read")]
        private static extern int _BBRFReaderMifare_Read(uint m_hRFReader,
                                 BBRFReader_Mifare Mifare_Authenticate,
                                 byte[] ResponseData,
                                 BBRFReader_SW Status_SW);

        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderMifare_Write")]
        private static extern int _BBRFReaderMifare_Write(uint m_hRFReader,
                                  BBRFReader_Mifare Mifare_Authenticate,
                                  byte[] ResponseData,
                                  BBRFReader_SW Status_SW);

        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderMifare_Subtract_Value")]
        private static extern int _BBRFReaderMifare_Subtract_Value(uint m_hRFReader,
                                           BBRFReader_Mifare Mifare_Authenticate,
                                           byte[] MemVal,
                                           BBRFReader_SW Status_SW);

        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderMifare_Add_Value")]
        private static extern int _BBRFReaderMifare_Add_Value(uint m_hRFReader,
                                      BBRFReader_Mifare Mifare_Authenticate,
                                      byte[] MemVal,
                                      BBRFReader_SW Status_SW);

        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderMifare_Restore")]
        private static extern int _BBRFReaderMifare_Restore(uint m_hRFReader,
                                    BBRFReader_Mifare Mifare_Authenticate,
                                    BBRFReader_SW Status_SW);

        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderMifare_Transfer")]
        private static extern int _BBRFReaderMifare_Transfer(uint m_hRFReader,
                                     BBRFReader_Mifare Mifare_Authenticate,
                                     BBRFReader_SW Status_SW);

        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderMifare_Create")]
        private static extern int _BBRFReaderMifare_Create(uint m_hRFReader,
                                   BBRFReader_Mifare Mifare_Authenticate,
                                   byte[] PurseVal,
                                   BBRFReader_SW Status_SW);

        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderMifarePurse_Read")]
        private static extern int _BBRFReaderMifarePurse_Read(uint m_hRFReader,
                                      BBRFReader_Mifare Mifare_Authenticate,
                                      byte[] PurseVal,
                                      BBRFReader_SW Status_SW);

        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderMifarePurse_Debit")]
        private static extern int _BBRFReaderMifarePurse_Debit(uint m_hRFReader,
                                       BBRFReader_Mifare Mifare_Authenticate,
                                       byte[] PurseVal,
                                       BBRFReader_SW Status_SW);

        [DllImport("bbappapi.dll", EntryPoint = "BBRFReaderMifarePurse_Credit")]
        private static extern int _BBRFReaderMifarePurse_Credit(uint m_hRFReader,
                                        BBRFReader_Mifare Mifare_Authenticate,
                                        byte[] PurseVal,
                                        BBRFReader_SW Status_SW);
        #endregion


        /// <summary>
        /// Both register arguments are passed by reference, so the native side receives pointers
        /// and may update either byte.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBReadControllerReg")]
        private static extern int _BBReadControllerReg(uint m_hRFReader, ref byte RegAddr, 
                                                                          ref byte RegData);

        
        [DllImport("bbappapi.dll", EntryPoint = "BBWriteControllerReg")]
        private static extern int _BBWriteControllerReg(uint m_hRFReader, ref byte RegAddr, 
                                                                          ref byte RegData);


        /// <summary>
        /// CommandLen travels separately from Command, so it must not exceed Command.Length.
        /// DataLen comes back by reference alongside the Data buffer.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBTransExchange")]
        private static extern int _BBTransExchange(uint m_hRFReader, byte[] Command, uint CommandLen,
                                                                     byte[] Data, ref uint DataLen);
        
        
        [DllImport("bbappapi.dll", EntryPoint = "BBControllerTimeOut")]
        private static extern int _BBControllerTimeOut(uint m_hRFReader, byte[] TimeOut);





        /// <summary>
        /// The object starts with no handle, and nothing reaches the driver until Open.
        /// </summary>
        public RFReader()
        {
            InitThis();
        }




        private void InitThis()
        {
            m_hRFReader = 0;
        }

        /// <summary>
        /// A nonzero handle is the only test; the driver is not asked whether the reader still
        /// answers.
        /// </summary>
        public bool IsOpened()
        {
            if (m_hRFReader == 0) return false;
            else return true;
        }

        public bool Open()
        {
            // A second Open on an already open object returns false and keeps the existing handle
            // instead of opening another.
            if (IsOpened() == true) return false;

            m_hRFReader = _BBRFReaderOpen();
            if (m_hRFReader == 0)
            {
                // MessageBox.Show is modal. On any failure in this class, the calling thread waits
                // until the user dismisses the box before false is returned.
                MessageBox.Show("Open Failed");
                return false;
            }
            else
                return true;
        }


        public bool Close()
        {
            uint rtn = 0;
            if (IsOpened() == false) return false;
            // The handle stays set when the native close fails, so IsOpened remains true and Close
            // can be called again.
            rtn = _BBRFReaderClose(m_hRFReader);
            if (rtn != 0)
            {
                MessageBox.Show("Close Failed");
                return false;
            }
            else
            {
                m_hRFReader = 0;
                return true;
            }
        }

        //++++++++++RF Control==========>
        public bool RF_On()
        {
            // Unlike most wrappers, no IsOpened check comes first. A zero handle is handed to the
            // native call, and its status decides the result.
            uint rtn = 0;
            rtn = _BBRFReaderRF_On(m_hRFReader);
            if (rtn != 0)
            {
                MessageBox.Show("RF On Failed");
                return false;
            }
            else
                return true;
        }

        public bool RF_Off()
        {
            uint rtn = 0;
            // When no reader is open, this method returns false without a message box, so a false
            // result alone does not say which case happened.
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderRF_Off(m_hRFReader);
            if (rtn != 0)
            {
                MessageBox.Show("RF Off Failed");
                return false;
            }
            else
                return true;
        }

        public bool RF_Reset()
        {
            uint rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderRF_Reset(m_hRFReader);
            if (rtn != 0)
            {
                MessageBox.Show("RF Reset Failed");
                return false;
            }
            else
                return true;
        }

        public bool ChangeModeType(uint CardType)
        {
            // As in RF_On, the native call goes out without an IsOpened check.
            uint rtn = 0;
            rtn = _BBRFReaderChangeModeType(m_hRFReader, CardType);
            if (rtn != 0)
            {
                MessageBox.Show("ChangeModeType Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// Only the return status is checked, so CardType should be read only when this returns
        /// true.
        /// </summary>
        public bool ReadModeType(ref uint CardType)
        {
            uint rtn = 0;
            rtn = _BBRFReaderReadModeType(m_hRFReader, ref CardType);
            if (rtn != 0)
            {
                MessageBox.Show("ChangeModeType Failed");
                return false;
            }
            else
                return true;
        }

        //==========>

        public bool GetReaderParam(ref uint BaudRateA, ref uint BaudRateB)
        {
            // When no reader is open, BaudRateA and BaudRateB come back exactly as the caller
            // passed them.
            uint rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderGetReaderParam(m_hRFReader, ref BaudRateA, ref BaudRateB);

            if (rtn != 0)
            {
                MessageBox.Show("GetReaderParam Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// TG receives the result through its reference. After an early false because no reader is
        /// open, TG keeps the caller's value.
        /// </summary>
        public bool ISO14443_A_RequestALL_A(ref uint TG)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderISO14443_A_RequestALL_A(m_hRFReader, ref TG);

            if (rtn != 0)
            {
                MessageBox.Show("RequestALL_A Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// Same flow as ISO14443_A_RequestALL_A, but it calls the RequestA export.
        /// </summary>
        public bool ISO14443_A_Request_A(ref uint TG)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderISO14443_A_RequestA(m_hRFReader, ref TG);

            if (rtn != 0)
            {
                MessageBox.Show("Request_A Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// CLVL, SN and COL pass straight through. The caller allocates SN, and COL comes back by
        /// reference.
        /// </summary>
        public bool ISO14443_A_Anticollision(uint CLVL, byte[] SN, ref uint COL)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderISO14443_A_Anticollision(m_hRFReader, CLVL, SN, ref COL);

            if (rtn != 0)
            {
                MessageBox.Show("Anticollision Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// SAK comes back by reference. SN is read through a bare pointer, so it must hold as many
        /// bytes as the native call reads.
        /// </summary>
        public bool ISO14443_A_Select(uint CLVL, byte[] SN, ref uint SAK)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderISO14443_A_Select(m_hRFReader, CLVL, SN, ref SAK);

            if (rtn != 0)
            {
                MessageBox.Show("Select Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// Only the handle is passed, so no card argument can be given here.
        /// </summary>
        public bool ISO14443_A_Halt()
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderISO14443_A_Halt(m_hRFReader);

            if (rtn != 0)
            {
                MessageBox.Show("Halt Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// ATS must be allocated before the call. ATSSize comes back by reference with the native
        /// call's size value.
        /// </summary>
        public bool ISO14443_A_RequestForAnswerToSelect(uint CID, byte[] ATS, ref uint ATSSize)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderISO14443_A_RequestForAnswerToSelect(m_hRFReader, CID, ATS, ref ATSSize);

            if (rtn != 0)
            {
                MessageBox.Show("RequestForAnswerToSelect Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// BitRate is a plain uint built by ORing BitRate enum members. For example,
        /// (uint)(BitRate.READER_TO_CARD_848 | BitRate.CARD_TO_READER_848) is 0x03 | 0x0C = 0x0F.
        /// </summary>
        public bool ISO14443_A_ProtocolParameterSelection(uint CID, uint BitRate)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderISO14443_A_ProtocolParameterSelection(m_hRFReader, CID, BitRate);

            if (rtn != 0)
            {
                MessageBox.Show("ProtocolParameterSelection Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// The ref only passes the caller's variable and is never reassigned. The answer lands in
        /// the existing object through the [In, Out] import.
        /// </summary>
        public bool ISO14443_B_Request_B(uint AFI, uint NBSlot, ref BBRFReader_ATQBResponse ATQB)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderISO14443_B_Request_B(m_hRFReader, AFI, NBSlot, ATQB);

            if (rtn != 0)
            {
                MessageBox.Show("Request_B Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// Same flow as ISO14443_B_Request_B, calling the RequestALL_B export with the same AFI and
        /// NBSlot arguments.
        /// </summary>
        public bool ISO14443_B_RequestAll_B( uint AFI, uint NBSlot,ref BBRFReader_ATQBResponse ATQB)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderISO14443_B_RequestALL_B(m_hRFReader,AFI,  NBSlot, ATQB);

            if (rtn != 0)
            {
                MessageBox.Show("RequestAll_B Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// ATQB is written through the same [In, Out] marshalling as the request calls.
        /// </summary>
        public bool ISO14443_B_SlotMarker(uint NBSlot, ref BBRFReader_ATQBResponse ATQB, ref uint Attrib_Resp)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderISO14443_B_SlotMarker(m_hRFReader, NBSlot,  ATQB);

            if (rtn != 0)
            {
                MessageBox.Show("SlotMarker Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// This method reads ATQB.PICC and ATQB.Pro_Info, so the object should come from a prior
        /// type B request or slot marker. Once the reader is open, a null ATQB throws
        /// NullReferenceException.
        /// </summary>
        public bool ISO14443_B_Attrib(ref BBRFReader_ATQBResponse ATQB, uint CID, BBRFReader_BitRate Bit, 
                                                                       ref uint Attrib_Resp)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            // Bit is a blittable class, so its two int fields reach the native side by pointer.
            // Attrib_Resp returns by reference.
            rtn = _BBRFReaderISO14443_B_Attrib(m_hRFReader,ATQB.PICC,ATQB.Pro_Info, CID,  Bit,  
                                                                       ref Attrib_Resp);

            if (rtn != 0)
            {
                MessageBox.Show("Attrib Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// Like ISO14443_B_Attrib, this dereferences ATQB.PICC, so once the reader is open a null
        /// ATQB throws before the native call.
        /// </summary>
        public bool ISO14443_B_Halt_B(ref BBRFReader_ATQBResponse ATQB)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderISO14443_B_Halt_B(m_hRFReader, ATQB.PICC);

            if (rtn != 0)
            {
                MessageBox.Show("Halt Failed");
                return false;
            }
            else
                return true;
        }


        //==========>  Mifare Command

        public bool Mifare_Authenticate(ref BBRFReader_Mifare Mifare_Authenticate, ref BBRFReader_SW Status_SW)
        {
            // Success means only a zero native return. SW1 and SW2 in Status_SW are left for the
            // caller to inspect.
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderMifare_Authenticate(m_hRFReader, Mifare_Authenticate, Status_SW);

            if (rtn != 0)
            {
                MessageBox.Show("Authenticate Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// ResponseData goes as a bare pointer, and the wrapper does not check its length, so the
        /// caller sizes it.
        /// </summary>
        public bool Mifare_Read(ref BBRFReader_Mifare Mifare_Authenticate, byte[] ResponseData, ref BBRFReader_SW Status_SW)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderMifare_Read(m_hRFReader, Mifare_Authenticate, ResponseData, Status_SW);

            if (rtn != 0)
            {
                MessageBox.Show("Read Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// ResponseData uses the same pointer marshalling as in Mifare_Read, so the bytes must be
        /// in place before the call.
        /// </summary>
        public bool Mifare_Write(ref BBRFReader_Mifare Mifare_Authenticate, byte[] ResponseData, ref BBRFReader_SW Status_SW)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderMifare_Write(m_hRFReader, Mifare_Authenticate, ResponseData, Status_SW);

            if (rtn != 0)
            {
                MessageBox.Show("Write Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// MemVal is passed as a pointer with no length. Status bytes land in the shared Status_SW
        /// object.
        /// </summary>
        public bool Mifare_SubStractValue(ref BBRFReader_Mifare Mifare_Authenticate, byte[] MemVal,ref BBRFReader_SW Status_SW)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderMifare_Subtract_Value(m_hRFReader, Mifare_Authenticate, MemVal,Status_SW);

            if (rtn != 0)
            {
                MessageBox.Show("SubStract Failed");
                return false;
            }
            else
                return true;
        }
        
        /// <summary>
        /// Mirrors Mifare_SubStractValue with the add export, using the same argument shapes.
        /// </summary>
        public bool Mifare_AddValue(ref BBRFReader_Mifare Mifare_Authenticate, byte[] MemVal,ref BBRFReader_SW Status_SW)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderMifare_Add_Value(m_hRFReader, Mifare_Authenticate, MemVal,Status_SW);

            if (rtn != 0)
            {
                MessageBox.Show("Add Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// There is no data buffer here; only the Mifare descriptor and the status object are
        /// passed.
        /// </summary>
        public bool Mifare_Restore(ref BBRFReader_Mifare Mifare_Authenticate, ref BBRFReader_SW Status_SW)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderMifare_Restore(m_hRFReader, Mifare_Authenticate ,Status_SW);

            if (rtn != 0)
            {
                MessageBox.Show("Restore Failed");
                return false;
            }
            else
                return true;
        }
      
        /// <summary>
        /// Same shape as Mifare_Restore, calling the transfer export.
        /// </summary>
        public bool Mifare_Transfer(ref BBRFReader_Mifare Mifare_Authenticate, ref BBRFReader_SW Status_SW)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderMifare_Transfer(m_hRFReader, Mifare_Authenticate, Status_SW);

            if (rtn != 0)
            {
                MessageBox.Show("Transfer Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// This calls the BBRFReaderMifare_Create export, while the other purse wrappers call
        /// BBRFReaderMifarePurse_ exports.
        /// </summary>
        public bool MifarePurse_Create(ref BBRFReader_Mifare Mifare_Authenticate,byte[] PurseVal,ref BBRFReader_SW Status_SW)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderMifare_Create(m_hRFReader, Mifare_Authenticate, PurseVal, Status_SW);

            if (rtn != 0)
            {
                MessageBox.Show("Create Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// PurseVal is passed as a bare pointer, so the caller sizes it.
        /// </summary>
        public bool MifarePurse_Read(ref BBRFReader_Mifare Mifare_Authenticate, byte[] PurseVal,ref BBRFReader_SW Status_SW)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderMifarePurse_Read(m_hRFReader, Mifare_Authenticate, PurseVal, Status_SW);

            if (rtn != 0)
            {
                MessageBox.Show("Create Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// Same signature and flow as MifarePurse_Read, calling the debit export.
        /// </summary>
        public bool MifarePurse_Debit(ref BBRFReader_Mifare Mifare_Authenticate, byte[] PurseVal, ref BBRFReader_SW Status_SW)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderMifarePurse_Debit(m_hRFReader, Mifare_Authenticate, PurseVal, Status_SW);

            if (rtn != 0)
            {
                MessageBox.Show("Debit Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// Same signature and flow as MifarePurse_Debit, calling the credit export.
        /// </summary>
        public bool MifarePurse_Credit(ref BBRFReader_Mifare Mifare_Authenticate, byte[] PurseVal, ref BBRFReader_SW Status_SW)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBRFReaderMifarePurse_Credit(m_hRFReader, Mifare_Authenticate, PurseVal, Status_SW);

            if (rtn != 0)
            {
                MessageBox.Show("Credit Failed");
                return false;
            }
            else
                return true;
        }

        //==========> 

        public bool ReadControllerReg(ref byte RegAddr, ref byte RegData)
        {
            // RegAddr and RegData are the caller's variables, not the same-named fields. Both go
            // by reference, so either can change on return.
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBReadControllerReg(m_hRFReader, ref RegAddr, ref RegData);
            if (rtn != 0)
            {
                MessageBox.Show("Reg Read Failed");
                return false;
            }
            else
                return true;
        }
        
        /// <summary>
        /// Both bytes are passed by reference even for a write, so the native call may update the
        /// caller's variables.
        /// </summary>
        public bool WriteControllerReg(ref byte RegAddr, ref byte RegData)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBWriteControllerReg(m_hRFReader, ref RegAddr, ref RegData);

            if (rtn != 0)
            {
                MessageBox.Show("Reg Write Failed");
                return false;
            }
            else
                return true;
        }


        /// <summary>
        /// Command is sent with the separate CommandLen. Data is passed as a bare pointer, and
        /// DataLen comes back by reference.
        /// </summary>
        public bool TransExchange(byte[] Command, uint CommandLen,
                                                byte[] Data, ref uint DataLen)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBTransExchange(m_hRFReader , Command,  CommandLen,Data, ref DataLen);

            if (rtn != 0)
            {
                MessageBox.Show("Reg TransExchange Failed");
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// Timeout is passed as a bare pointer to its bytes, and the wrapper adds no length or
        /// format check.
        /// </summary>
        public bool ControllerTimeOut(byte[] Timeout)
        {
            int rtn = 0;
            if (IsOpened() == false) return false;
            rtn = _BBControllerTimeOut(m_hRFReader, Timeout);

            if (rtn != 0)
            {
                MessageBox.Show("Reg TimeOut Failed");
                return false;
            }
            else
                return true;
        }
    }
}

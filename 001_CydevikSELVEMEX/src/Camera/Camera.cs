/*
 * Wraps the camera functions of bbcfdll.dll. Camera owns one native handle, where 0 means closed;
 * Open sets it from a client window handle, and Close clears it, which the finalizer also runs.
 * Apart from Open, Close and IsOpened, each method returns BB_CAMERA_CODE_ERR_INVALID_HANDLE when
 * the camera is closed. Otherwise it calls the native function, usually with fields of a
 * caller-filled CameraParameter, and returns that status unchanged. The enums above the class
 * supply values for those fields and are cast to uint at each call. The Preview methods and the
 * GetRawDataPreview methods form two parallel families that take the same arguments.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;

namespace Cydevik.SELVEMEX.Camera
{
    public enum effect_mode
    {
        /// <summary>
        /// Values 0 to 2, sent as nEffect by PreviewStart and GetRawDataPreviewStart and by
        /// SetEffect.
        /// </summary>
        EFX_NONE = 0,            /* no effects & faster snapshot */
        EFX_NEGATIVE,            /* negative mode */
        EFX_SEPIA                /* monocrome mode */
    }
    public enum white_balance_mode
    {
        /// <summary>
        /// Starts at 1, so MWB_INCANDESCENT is 2. The default 0 in a new CameraParameter.wb_mode
        /// names neither member.
        /// </summary>
        MWB_AUTO = 1,            /* auto white balance */
        MWB_INCANDESCENT            /* incandescent lamp */
    }
    public enum flip_mode
    {
        /// <summary>
        /// FLIP_180 is 3, the sum of FLIP_HORIZONTAL 1 and FLIP_VERTICAL 2.
        /// </summary>
        FLIP_NORMAL = 0,         /* Normal, no fliped mode */
        FLIP_HORIZONTAL = 1,     /* input text is fliped x-axis */
        FLIP_VERTICAL = 2,       /* input text is y-axis fliped */
        FLIP_180 = 3             /* Vertical-flip + Horizontal-flip */
    }

    public enum frame_rate_mode
    {
        /// <summary>
        /// Sent by SetNightMode from CameraParameter.fr_mode.
        /// </summary>
        AUTO = 0,
        NIGHT = 1
    }
    public enum rotation_degree
    {
        /// <summary>
        /// Sent to the native capture as an index, not in degrees: ROTATE_90 passes 1 and
        /// ROTATE_270 passes 3.
        /// </summary>
        ROTATE_0 = 0,
        ROTATE_90 = 1,
        ROTATE_180 = 2,
        ROTATE_270 = 3
    }
    public enum save_mode
    {
        /// <summary>
        /// Sent as the bSaveMode argument of Capture.
        /// </summary>
        SAVE_SMARTPHONE_MODE = 0, /* Original data, system call */
        SAVE_VGA_MODE = 1,        /* Resize from original, system call */
        SAVE_QCIF_MODE = 2        /* Resize from original, system call */
    }

    public class Camera
    {
        /// <summary>
        /// The wrappers return native statuses unchanged. The only code they produce themselves is
        /// BB_CAMERA_CODE_ERR_INVALID_HANDLE, 2, for a closed camera.
        /// </summary>
        public const uint  BB_CAMERA_CODE_SUCCESS				    = 0;
        public const uint  BB_CAMERA_CODE_ERR_UNKNOWN			    = 1;
        public const uint  BB_CAMERA_CODE_ERR_INVALID_HANDLE	    = 2;
        public const uint  BB_CAMERA_CODE_ERR_INVALID_PARAMETER    = 3;

        /// <summary>
        /// Native camera handle; 0 means closed.
        /// </summary>
        private uint m_nCameraHandle;

        /// <summary>
        /// Opens the camera for the given client window handle and returns a camera handle.
        /// IsOpened treats a returned 0 as a failed open.
        /// </summary>
        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraOpenCS")]
        static extern UInt32 _BBCameraOpenCS(IntPtr clientHandle);
        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraCloseCS")]
        static extern UInt32 _BBCameraCloseCS(UInt32 cameraHandle);

        /// <summary>
        /// Arguments are matched by position, so PreviewStart must pass them in exactly this order:
        /// the preview rectangle, then flip, effect, white balance, brightness, saturation,
        /// contrast and zoom.
        /// </summary>
        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraPreviewStartCS")]
        static extern UInt32 _BBCameraPreviewStartCS(uint cameraHandle,
												    uint x, uint y, uint w, uint h,                                                    
                                                    uint nFlip,
                                                    uint nEffect,
                                                    uint nWb,
                                                    uint nBright,
                                                    uint nSat,
                                                    uint nCont,
                                                    uint nZoom);	
        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraPreviewStopCS")]
        static extern UInt32 _BBCameraPreviewStopCS(UInt32 cameraHandle);        

        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraPreviewPauseCS")]
        static extern UInt32 _BBCameraPreviewPauseCS(UInt32 cameraHandle);

        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraPreviewResumeCS")]
        static extern UInt32 _BBCameraPreviewResumeCS(UInt32 cameraHandle);

        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraPreviewZoomCS")]
        static extern UInt32 _BBCameraPreviewZoomCS(uint cameraHandle, uint nValue);

        /// <summary>
        /// The file name is passed as a StringBuilder, marshaled as a character buffer. The save
        /// mode and save-file flag are plain uints.
        /// </summary>
        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraCaptureCS")]
        static extern UInt32 _BBCameraCaptureCS(UInt32 cameraHandle,
														    UInt32 w,
                                                            UInt32 h,
                                                            UInt32 q,
                                                            StringBuilder szFileName,
                                                            UInt32 nRotate,
                                                            UInt32 nStrobe,
                                                            UInt32 bSaveMode,
                                                            UInt32 bIsSaveFile);
        /// <summary>
        /// Takes no camera handle. The byte array is blittable, so the native side writes straight
        /// into the caller's array. No length is passed with it, so the caller must size the array.
        /// </summary>
        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraGetAppPreviewBufferCS")]
        static extern UInt32 _BBCameraGetAppPreviewBufferCS(byte[] app_buffer);

        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraSetWhiteBalanceCS")]
        static extern UInt32 _BBCameraSetWhiteBalanceCS(UInt32 cameraHandle,
                                                            UInt32 nValue);
        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraSetContrastCS")]
        static extern UInt32 _BBCameraSetContrastCS(UInt32 cameraHandle,
                                                            UInt32 nValue);
        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraSetSaturationCS")]
        static extern UInt32 _BBCameraSetSaturationCS(UInt32 cameraHandle,
                                                            UInt32 nValue);
        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraSetBrightnessCS")]
        static extern UInt32 _BBCameraSetBrightnessCS(UInt32 cameraHandle,
                                                            UInt32 nValue);
        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraSetEffectCS")]
        static extern UInt32 _BBCameraSetEffectCS(UInt32 cameraHandle,
                                                            UInt32 nValue);
        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraSetFlipCS")]
        static extern UInt32 _BBCameraSetFlipCS(UInt32 cameraHandle,
                                                            UInt32 nValue);
        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraSetStrobeCS")]
        static extern UInt32 _BBCameraSetStrobeCS(UInt32 cameraHandle,
                                                            bool bEnable);
        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraNightModeCS")]
        static extern UInt32 _BBCameraNightModeCS(UInt32 cameraHandle,
                                                            UInt32 nValue);

        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraStoreCaptureImageCS")]
        static extern UInt32 _BBCameraStoreCaptureImageCS(UInt32 cameraHandle,
                                                            UInt32 bIsSaveFile);

        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraRestartPreviewFromCaptureCS")]
        static extern UInt32 _BBCameraRestartPreviewFromCaptureCS(UInt32 cameraHandle);

        /// <summary>
        /// Same parameter list and order as BBCameraPreviewStartCS, and GetRawDataPreviewStart
        /// fills it the same way.
        /// </summary>
        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraGetRawDataStartCS")]
        static extern UInt32 _BBCameraGetRawDataStartCS(uint cameraHandle,
												    uint x, uint y, uint w, uint h,                                                    
                                                    uint nFlip,
                                                    uint nEffect,
                                                    uint nWb,
                                                    uint nBright,
                                                    uint nSat,
                                                    uint nCont,
                                                    uint nZoom);	
        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraGetRawDataStopCS")]
        static extern UInt32 _BBCameraGetRawDataStopCS(UInt32 cameraHandle);        

        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraGetRawDataPauseCS")]
        static extern UInt32 _BBCameraGetRawDataPauseCS(UInt32 cameraHandle);

        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraGetRawDataResumeCS")]
        static extern UInt32 _BBCameraGetRawDataResumeCS(UInt32 cameraHandle);

        [DllImport("bbcfdll.dll", EntryPoint = "BBCameraGetRawDataZoomCS")]
        static extern UInt32 _BBCameraGetRawDataZoomCS(uint cameraHandle, uint nValue);


        public Camera()
        {
            InitThis();
        }
        /// <summary>
        /// The finalizer runs Close, so the native handle is closed when an instance is collected
        /// without an explicit Close.
        /// </summary>
        ~Camera()
        {
            Close();
        }
        private void InitThis()
        {
            m_nCameraHandle = 0;
        }

        /// <summary>
        /// Returns false when the camera is already open, keeping the existing handle. It also
        /// returns false when the native open returns 0.
        /// </summary>
        public bool Open(IntPtr clientHandle)
        {
            if (IsOpened())
                return false;

            m_nCameraHandle = _BBCameraOpenCS(clientHandle);
            if (!IsOpened())
                return false;

            return true;
        }

        public bool IsOpened() 
        {
            if (m_nCameraHandle == 0)
                return false;

            return true;
        }

        /// <summary>
        /// Returns true when already closed. If the native close fails, the handle is kept and
        /// false is returned, so Close can be tried again.
        /// </summary>
        public bool Close()
        {

            if (!IsOpened())
                return true;

            if ( (0 != _BBCameraCloseCS(m_nCameraHandle)))
                return false;

            m_nCameraHandle = 0;
            return true;
        }

        public uint PreviewStop()
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraPreviewStopCS(m_nCameraHandle);

        }
        /// <summary>
        /// A closed camera returns the handle error before param is touched. Once the camera is
        /// open, a null param throws NullReferenceException. Enum fields are cast to uint, so for
        /// example FLIP_180 is sent as 3.
        /// </summary>
        public uint PreviewStart(ref CameraParameter param)
        {

            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;


            return _BBCameraPreviewStartCS(	m_nCameraHandle,
                                            param.preview_x, param.preview_y, param.preview_width, param.preview_height,
                                            (uint)param.fp_mode,
                                            (uint)param.ef_mode,
                                            (uint)param.wb_mode,
                                            param.brightness,
                                            param.saturation,
                                            param.contrast,
                                            param.preview_zoom );
        
        }

        public uint PreviewPause()
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraPreviewPauseCS(	m_nCameraHandle);
        }

        public uint PreviewResume()
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraPreviewResumeCS(m_nCameraHandle);
        }

        /// <summary>
        /// Forwards only preview_zoom; the other fields of param are not read.
        /// </summary>
        public uint PreviewZoom(ref CameraParameter param)
        {
             if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraPreviewZoomCS(m_nCameraHandle, param.preview_zoom);

        }
        /// <summary>
        /// Sends the capture size, ImageQuality, file name, rotation index, strobe value, save mode
        /// and isSaveFile. A null capture_file_name reaches the native side as a null pointer.
        /// </summary>
        public uint Capture(ref CameraParameter param)
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

             return _BBCameraCaptureCS(	m_nCameraHandle,
                                        param.capture_width,
										param.capture_height,
										param.ImageQuality,
										param.capture_file_name,
										(uint)param.rotation,
										param.capture_strobe_on,
                                        (uint)param.stillimage_savemode,
										param.isSaveFile);

        }

        /// <summary>
        /// The ref only passes the array along. The camera handle is not sent; the handle is used
        /// here only for the open check.
        /// </summary>
        public uint GetAppPreviewBuffer(ref byte[] app_buffer)
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraGetAppPreviewBufferCS(app_buffer);
        }

        /// <summary>
        /// Each setter from here forwards a single field of param and reads none of the others.
        /// </summary>
        public uint SetWhiteBalance(ref CameraParameter param)
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraSetWhiteBalanceCS(m_nCameraHandle, (uint)param.wb_mode);
        }
        public uint SetContrast(ref CameraParameter param)
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraSetContrastCS(m_nCameraHandle, param.contrast);
        }
        public uint SetSaturation(ref CameraParameter param)
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraSetSaturationCS(m_nCameraHandle, param.saturation);
        }
        public uint SetBrightness(ref CameraParameter param)
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraSetBrightnessCS(m_nCameraHandle, param.brightness);
        }
        public uint SetEffect(ref CameraParameter param)
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraSetEffectCS(m_nCameraHandle, (uint)param.ef_mode);
        }
        public uint SetFlip(ref CameraParameter param)
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraSetFlipCS(m_nCameraHandle, (uint)param.fp_mode);
        }
        
        /// <summary>
        /// Takes a bool directly, whereas Capture sends the strobe setting as the uint
        /// capture_strobe_on.
        /// </summary>
        public uint SetStrobe(bool bEnable)
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraSetStrobeCS(m_nCameraHandle, bEnable);
        }
        
        /// <summary>
        /// Sends fr_mode, either AUTO 0 or NIGHT 1.
        /// </summary>
        public uint SetNightMode(ref CameraParameter param)
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraNightModeCS(m_nCameraHandle, (uint)param.fr_mode);
        }

        /// <summary>
        /// Sends only isSaveFile, the same flag Capture passes as its last argument.
        /// </summary>
        public uint CameraStoreCaptureImage(ref CameraParameter param)
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraStoreCaptureImageCS(m_nCameraHandle,param.isSaveFile);
        }

        public uint CameraRestartPreviewFromCapture()
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraRestartPreviewFromCaptureCS(m_nCameraHandle);
        }

        public uint GetRawDataPreviewStop()
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraGetRawDataStopCS( m_nCameraHandle );

        }
        /// <summary>
        /// Mirrors PreviewStart field for field but calls the raw-data entry point.
        /// </summary>
        public uint GetRawDataPreviewStart(ref CameraParameter param)
        {

            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;


            return _BBCameraGetRawDataStartCS(	m_nCameraHandle,
                                                param.preview_x, param.preview_y, param.preview_width, param.preview_height,
                                                (uint)param.fp_mode,
                                                (uint)param.ef_mode,
                                                (uint)param.wb_mode,
                                                param.brightness,
                                                param.saturation,
                                                param.contrast,
                                                param.preview_zoom );
        
        }

        public uint GetRawDataPreviewPause()
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraGetRawDataPauseCS( m_nCameraHandle );
        }

        public uint GetRawDataPreviewResume()
        {
            if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraGetRawDataResumeCS( m_nCameraHandle );
        }

        public uint GetRawDataPreviewZoom(ref CameraParameter param)
        {
             if (!IsOpened())
                return BB_CAMERA_CODE_ERR_INVALID_HANDLE;

            return _BBCameraGetRawDataZoomCS( m_nCameraHandle, param.preview_zoom );

        }
    }
}

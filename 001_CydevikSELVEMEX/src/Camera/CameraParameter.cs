/*
 * A plain container of camera settings that callers fill and pass by ref to Camera. Each Camera
 * method reads only the fields it forwards, and nothing here checks or changes them.
 */
using System;
using System.Text;

namespace Cydevik.SELVEMEX.Camera
{
    public class CameraParameter
    {
        public UInt32 preview_width;
        public UInt32 preview_height;
        public UInt32 preview_x;
        public UInt32 preview_y;
        public UInt32 preview_zoom;

        /// <summary>
        /// Passed to the native capture as a character buffer; a null value reaches it as a null
        /// pointer.
        /// </summary>
        public StringBuilder capture_file_name;
        public UInt32 capture_width;
        public UInt32 capture_height;
        public UInt32 capture_strobe_on;

        public UInt32 ImageQuality;

        public UInt32 contrast;
        public UInt32 saturation;
        public UInt32 brightness;
        public effect_mode ef_mode;
        public white_balance_mode wb_mode;
        public flip_mode fp_mode;
        public frame_rate_mode fr_mode;
        public rotation_degree rotation;

        public save_mode stillimage_savemode;

        public byte[] p_app_buffer;
        public byte[] p_app_capture_buffer;

        public UInt32 isSaveFile;

    }
}

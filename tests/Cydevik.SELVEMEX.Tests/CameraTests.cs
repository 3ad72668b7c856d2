/*
 * Runs the camera wrapper through preview, settings, capture and raw preview, using one
 * CameraParameter that every call takes by ref, and checks that a closed camera answers with the
 * invalid-handle code. The capture is checked by the size of the bitmap it writes into the device
 * folder.
 */
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;
using Xunit;
using Cydevik.SELVEMEX.Camera;

namespace LibraryTests
{
    public class CameraTests : DeviceFolder
    {
        [Fact]
        public void PreviewsSettingsAndACaptureToAFile()
        {
            CameraParameter param = new CameraParameter();
            param.preview_width = 240; param.preview_height = 180; param.preview_zoom = 1;
            param.wb_mode = white_balance_mode.MWB_AUTO; param.ef_mode = effect_mode.EFX_NONE; param.fp_mode = flip_mode.FLIP_NORMAL;
            param.brightness = param.saturation = param.contrast = 3;
            param.fr_mode = frame_rate_mode.NIGHT;
            param.capture_width = 64; param.capture_height = 48; param.ImageQuality = 90;
            // The capture name is rooted, and the test finds the file at the top level of the
            // device folder.
            param.capture_file_name = new StringBuilder("\\capture.bmp", 260);
            param.rotation = rotation_degree.ROTATE_90;
            param.stillimage_savemode = save_mode.SAVE_VGA_MODE;
            param.isSaveFile = 1;
            Camera camera = new Camera();
            // The form only supplies a window handle for Open and is disposed as soon as Open
            // returns.
            using (Form window = new Form())
                Assert.True(camera.Open(window.Handle));

            Assert.Equal(Camera.BB_CAMERA_CODE_SUCCESS, camera.PreviewStart(ref param));
            Assert.Equal(Camera.BB_CAMERA_CODE_SUCCESS, camera.PreviewPause());
            Assert.Equal(Camera.BB_CAMERA_CODE_SUCCESS, camera.PreviewResume());
            param.preview_zoom = 2;
            Assert.Equal(Camera.BB_CAMERA_CODE_SUCCESS, camera.PreviewZoom(ref param));
            // The codes are OR-ed into one assertion, so a failure shows up as one combined value
            // and not as the call that failed.
            Assert.Equal(Camera.BB_CAMERA_CODE_SUCCESS, camera.SetWhiteBalance(ref param) | camera.SetContrast(ref param)
                | camera.SetSaturation(ref param) | camera.SetBrightness(ref param) | camera.SetEffect(ref param)
                | camera.SetFlip(ref param) | camera.SetStrobe(true) | camera.SetNightMode(ref param));
            Assert.Equal(Camera.BB_CAMERA_CODE_SUCCESS, camera.Capture(ref param));
            // 54 header bytes plus 3 bytes for each of the 64×48 capture pixels: 54 + 9216 = 9270
            // bytes.
            Assert.Equal(54 + 64 * 3 * 48, new FileInfo(DeviceFile("capture.bmp")).Length);
            Assert.Equal(Camera.BB_CAMERA_CODE_SUCCESS, camera.CameraStoreCaptureImage(ref param));
            Assert.Equal(Camera.BB_CAMERA_CODE_SUCCESS, camera.CameraRestartPreviewFromCapture());
            Assert.Equal(Camera.BB_CAMERA_CODE_SUCCESS, camera.PreviewStop());

            Assert.Equal(Camera.BB_CAMERA_CODE_SUCCESS, camera.GetRawDataPreviewStart(ref param));
            Assert.Equal(Camera.BB_CAMERA_CODE_SUCCESS, camera.GetRawDataPreviewPause());
            Assert.Equal(Camera.BB_CAMERA_CODE_SUCCESS, camera.GetRawDataPreviewResume());
            Assert.Equal(Camera.BB_CAMERA_CODE_SUCCESS, camera.GetRawDataPreviewZoom(ref param));
            // Sized for the 240×180 preview set at the top at two bytes a pixel, 86400 bytes.
            byte[] buffer = new byte[240 * 180 * 2];
            Assert.Equal(Camera.BB_CAMERA_CODE_SUCCESS, camera.GetAppPreviewBuffer(ref buffer));
            Assert.Equal(Camera.BB_CAMERA_CODE_SUCCESS, camera.GetRawDataPreviewStop());
            Assert.True(camera.Close());
        }

        [Fact]
        public void AClosedCameraAnswersInvalidHandle()
        {
            Camera camera = new Camera();
            // Open accepts a zero window handle; the invalid-handle code is expected only after
            // Close.
            Assert.True(camera.Open(IntPtr.Zero));
            Assert.True(camera.Close());
            CameraParameter param = new CameraParameter();
            Assert.Equal(Camera.BB_CAMERA_CODE_ERR_INVALID_HANDLE, camera.PreviewStart(ref param));
            Assert.Equal(Camera.BB_CAMERA_CODE_ERR_INVALID_HANDLE, camera.Capture(ref param));
        }
    }
}

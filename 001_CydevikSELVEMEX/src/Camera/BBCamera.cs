using System.Windows.Forms;


namespace Cydevik.SELVEMEX.Camera
{
    /// <summary>
    /// Numeric values are passed to the native camera layer, so keep the existing numbers when
    /// adding or reordering members.
    /// </summary>
    public enum save_mode : int
    {
        auto_save = 0,

        manual_save = 1,
    };

    public enum effect_mode : int
    {
        effect_none = 0,
        effect_negative,
        effect_embossing,
        effect_black_n_white,
        effect_sketch,
        effect_solarization,
        effect_sephia,
        effect_aqua,
        effect_posterize,
        effect_warm,
        effect_cool,
        effect_antique,
        effect_moonlight,
        effect_fog,
        effect_gray,
        effect_violet
    };

    public enum white_balance_mode : int
    {
        wb_auto = 0,
        wb_cloudy,
        wb_daylight,
        wb_fluorescent_1,
        wb_fluorescent_2,
        wb_light_bulb
    };

    /// <summary>
    /// Zero means the default orientation, so rotate_0 is 1 rather than 0.
    /// </summary>
    public enum rotation_degree : int
    {
        rotate_default  = 0,
        rotate_0        = 1,
        rotate_90       = 2,
        rotate_180      = 3,
        rotate_270      = 4,
    };

    /// <summary>
    /// There is no zero member, so default(flip_mode) is not a named value.
    /// </summary>
    public enum flip_mode : int
    {
        flip_x      = 1,
        flip_y      = 2,
        flip_x_y    = 3,
        flip_origin = 4,
    };

    public enum frame_rate_mode : int
    {
        rate_auto           = 1,
        rate_day_manual     = 2,
        rate_night_manual   = 3
    };
}

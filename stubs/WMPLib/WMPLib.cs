// Stand-in for the media player's type library (WMPLib): there is no COM under Mono. The play
// states and the control and settings interfaces that the player screen uses; the control in
// AxWMPLib keeps their state.
namespace WMPLib
{
    public enum WMPPlayState { wmppsUndefined, wmppsStopped, wmppsPaused, wmppsPlaying, wmppsReady = 10 }

    public interface IWMPControls
    {
        void play();
        void pause();
        double currentPosition { get; set; }
    }

    public interface IWMPSettings
    {
        int volume { get; set; }
        double rate { get; set; }
        bool mute { get; set; }
    }
}

/*
 * Wraps a native media player object kept in unmanaged memory and forwards playback, seeking,
 * frame stepping, chapter, volume and window calls to it. The wrapper also joins a shared power
 * manager as an observer, so sleep and shutdown notices can reach the preview host or end the
 * message loop. The preview host is a WPF HwndHost: it sends its size to the player as the preview
 * rectangle and passes sleep notices out through a callback delegate. The host's SetManagedClass
 * must run before SetCallback, which links the player back to the host. SetPosition must run
 * before StartPlay for the start frame to apply.
 */
using System;
using System.Runtime.InteropServices;

using Bravenia.Utility;

using System.Windows.Interop;
using System.Windows;

namespace Bravenia.Logic.Player
{
	/// <summary>
	/// Holds the settings for one video to play: its file path, a list of cut entries, and a
	/// still-image orientation that defaults to ORIGINAL.
	/// </summary>
	public class tagPlayVideoInfo
	{
		public string filePath = null;
		public System.Collections.ArrayList cutInfo = null;
		public STILL_IMAGE_ORIENTATION imageOrientation = STILL_IMAGE_ORIENTATION.DRP_STILL_IMAGE_ORIENTATION_ORIGINAL;
	}
	
	/// <summary>
	/// One cut entry, bounded by an in point and an out point, with a flag that starts out false.
	/// </summary>
	public class tagPlayCutInfo
	{
		public uint inPoint		= 0;
		public uint outPoint	= 0; 
		public bool state		= false; 
	}
	
	/// <summary>
	/// ビデオ再生の機能を提供するMediaPlayer本体
	/// </summary>
	///////////////////////////////////////////////////////////////////////
	public partial class PlayerWrapper : IPowerObserverCLI, IDisposable
	{
		public static uint M_DRP_NO_ERROR = 0;			/// 正常状態
		/// <summary>
		/// The state codes are PLAY = 1, PAUSE = 2 and STOP = 3, so the numbers do not follow the
		/// order the fields are declared in.
		/// </summary>
		public static uint STATE_PLAY	= 1;
		public static uint STATE_STOP	= 3;
		public static uint STATE_PAUSE	= 2;
		/// <summary>
		/// The native player is reached only through this pointer, which every method below
		/// dereferences. Its memory is outside the garbage collector.
		/// </summary>
		private unsafe CMediaPlayer* m_pMediaPlayer;	/// ネイティブコードオブジェクト	
		private PowerManager		m_pPowerM;			/// スリープ管理クラス
		private string				m_ModelName;		/// オブジェクト名称
		/// <summary>
		/// Stored by SetPosition and read only by StartPlay. It is 0 until SetPosition is called.
		/// </summary>
		private long				m_StartPosition;	/// 再生開始位置
		private CPreviewHwndHost    m_pWinHost;

		[DllImport("user32.dll")]
		private static extern void PostQuitMessage(int nExitCode);

		/// <summary>
		/// 指定クラスを生成
		/// </summary>
		public unsafe PlayerWrapper()
		{
			// Allocates raw unmanaged memory the size of the native struct, then copies a newly
			// constructed CMediaPlayer value into it. The GC never moves or frees this memory.
			m_pMediaPlayer = (CMediaPlayer*)Marshal.AllocHGlobal(sizeof(CMediaPlayer));
			*m_pMediaPlayer = new CMediaPlayer();
			// The power manager comes from a shared accessor rather than being created here;
			// StartPowerManager and StopPowerManager attach and detach this wrapper on it.
			m_pPowerM = PowerManager.GetPowermanager();
			m_ModelName = "Player";
			m_pWinHost = null;
			m_StartPosition = 0;
   		}
		public void SetWindowHost(CPreviewHwndHost pWinHost)
		{
			m_pWinHost = pWinHost;
		}
		
		/// <summary>
		/// 再生ビデオメディアのフレームレートを取得する
		/// StartPlayの成功時のみ使用可能です
		/// </summary>
		/// <returns>ビデオメディアのフレームレート</returns>
		public unsafe uint GetFramerate()
		{
			return m_pMediaPlayer->GetFramerate();
		}

		/// <summary>
		/// 再生ビデオメディアのフレームレートを取得する
		/// StartPlayの成功時のみ使用可能です
		/// </summary>
		/// <returns>ビデオメディアのフレームレートベース</returns>
		public unsafe uint GetFramerateBase()
		{
			return m_pMediaPlayer->GetFramerateBase();
		}
		

		public unsafe long GetFrameNum()
		{
			return (long)m_pMediaPlayer->GetFrameNum();
		}

		/// <summary>
		/// 総再生時間を取得する
		/// StartPlayの成功時のみ使用可能です
		/// </summary>
		/// <returns>
		/// ビデオメディアの総再生時間(ms単位値)
		/// </returns>
		public unsafe uint GetDuration()
		{
			return m_pMediaPlayer->GetDuration();
		}		

		/// <summary>
		/// 総フレーム数を取得する
		/// StartPlayの成功時のみ使用可能です
		/// </summary>
		/// <returns>ビデオメディアの総フレーム数</returns>
		public unsafe uint GetTotalFrame()
		{
			return m_pMediaPlayer->GetTotalFrame();
		}					   

		/// <summary>
		/// 再生準備（設定された情報から再生情報を作成し、プログレッシブ再生を開始する）
		/// </summary>
		/// <returns>DRPエラー種別</returns>
		public unsafe bool StartPlay()
		{
			// Starts playback at m_StartPosition, so a call to SetPosition beforehand picks the
			// first frame. Without one, playback starts at 0.
			return m_pMediaPlayer->StartPlay(m_StartPosition);
		}

		/// <summary>
		/// 再生を開始する
		/// ソースが指定されていない場合は設定ファイルで指定されているソースから再生を開始する
		/// ソースが指定されている場合は指定されているソースから再生を開始する
		/// </summary>
		public unsafe uint Play()
		{
			return m_pMediaPlayer->Play();
		}

		/// <summary>
		/// 再生を停止する
		/// </summary>
		/// <returns>DRPエラー種別</returns>
		public unsafe uint Stop()
		{
			return m_pMediaPlayer->Stop();
		}

		/// <summary>
		/// 再生を一時停止する
		/// </summary>
		/// <returns>DRPエラー種別</returns>
		public unsafe uint Pause()
		{
			return m_pMediaPlayer->Pause();
		}		

		public unsafe long Seek(long pos)
		{
			return m_pMediaPlayer->Seek(pos);
		}

		/// <summary>
		/// 一時停止中の再生を再生する
		/// </summary>
		/// <returns>DRPエラー種別</returns>
		public unsafe uint ContinuePlay()
		{
			return m_pMediaPlayer->ContinuePlay();
		}
		

		/// <summary>
		///  順再生でこまめ送りをする
		/// </summary>
		public unsafe void Forward(int iNumber)
		{
			// The pointer is copied into a local and checked first, so a null native player makes
			// this call do nothing. The overload with no arguments does not check.
			CMediaPlayer *pMp = m_pMediaPlayer;
			if (null == pMp)
			{
				return;
			}
			pMp->Forward(iNumber);
		}
		public unsafe void Forward()
		{
			m_pMediaPlayer->Forward();
		}
		

		/// <summary>
		///  逆再生でこまめ送りをする
		/// </summary>
		public unsafe void Reverse()
		{
			m_pMediaPlayer->Reverse();
		}
		public unsafe void Reverse(int iNumber)
		{
			// Same null guard as Forward(int): with no native player, the reverse step is skipped
			// and no error is raised.
			CMediaPlayer *pMp = m_pMediaPlayer;
			if (null == pMp)
			{
				return;
			}
			pMp->Reverse(iNumber);
		}

		/// <summary>
		/// 開いているメディアファイルを閉じる。
		///  この関数を実行しても、MediaPlayerの再生エンジンはを閉じない
		///  MediaPlayerの再生エンジンを閉じるには、CloseoPlayerを実行してください
		/// </summary>
		public unsafe void CloseMediaFile()
		{
			m_pMediaPlayer->CloseMediaFile();
		}

		/// <summary>
		/// [検証専用]ビデオソースの一部を射出する（非圧縮などの大容量メディアの高速化を軽減するために入れた機能）
		/// </summary>
		/// <param name="in">射出する先頭フレーム番号</param>
		/// <param name="out">射出する終端フレーム番号</param>
		/// <returns>処理結果(true:成功、false:失敗)</returns>
		public unsafe bool CreateMediaSourceByDivision(long @in,long @out)
		{
			return m_pMediaPlayer->CreateMediaSourceByDivision(@in, @out);
		}
		
		public unsafe bool CreateTimeline()
		{
			return m_pMediaPlayer->CreateTimeline();
		}

		/// <summary>
		/// ボリュームを設定
		/// </summary>
		/// <param name="ulVolume">設定ボリューム</param>
		public unsafe void SetVolume(uint ulVolume)
		{
			m_pMediaPlayer->SetVolume(ulVolume);
		}
		
		/// <summary>
		/// ミュート設定
		/// </summary>
		/// <param name="IfSilence">ミュート設定[ture:オン,false:オフ]</param>
		public unsafe void SetMute(bool IfSilence)
		{
			m_pMediaPlayer->SetMute(IfSilence);
		}

		/// <summary>
		/// Clears both native window handles; the other overload sets the render window and its
		/// owner window.
		/// </summary>
		public unsafe void InitPlay()
		{
			m_pMediaPlayer->m_hVideoRenderWindow = null;
			m_pMediaPlayer->m_hOwnerWindow = null;
		}
		public unsafe void InitPlay(HWND__* hwnd, HWND__* hParentWnd)
		{
		    m_pMediaPlayer->m_hVideoRenderWindow = hwnd;
		    m_pMediaPlayer->m_hOwnerWindow = hParentWnd;
		}

		/// <summary>
		/// CPreviewHwndHost calls this with its own client size, with the origin fixed at 0,0.
		/// </summary>
		public unsafe void SetPreviewRect(int left, int top, int right, int bottom)
		{
			m_pMediaPlayer->SetPreviewRect( left, top, right, bottom );
		}

		/// <summary>
		/// 現在チャプターの前ポジションを返却する
		/// </summary>
		/// <returns>再生位置</returns>
		public unsafe long GetNextPosition()
		{
			return ((long)m_pMediaPlayer->GetNextPosition());
		}

		/// <summary>
		/// 現在チャプターの後ポジションを返却する
		/// </summary>
		/// <returns>再生位置</returns>
		public unsafe long GetPrePosition()
		{
			return ((long)m_pMediaPlayer->GetPrePosition());
		}

		/// <summary>
		/// 現在の再生フレーム取得する
		/// </summary>
		/// <returns>フレーム単位の再生位置</returns>
		public unsafe long GetCurrentPosition()
		{
			return ((long)m_pMediaPlayer->GetCurrentPosition());
		}

		/// <summary>
		/// 静止画ファイルの時に、現在の再生フレームを回転する
		/// </summary>
		public unsafe void RotatePicture(STILL_IMAGE_ORIENTATION angle)
		{
			m_pMediaPlayer->RotatePicture((DRP_STILL_IMAGE_ORIENTATION ) angle);
		}

		/// <summary>
		/// ループ再生を行うかどうか設定する。
		/// </summary>
		public unsafe void SetLoop(bool isLoop)
		{
			m_pMediaPlayer->m_loop = isLoop;
		}

		public unsafe uint GetChapterNum()
		{
			return (uint)m_pMediaPlayer->m_nChapter;
		}

		public unsafe bool IfCurrentChapterEdge()
		{
			// True when the current chapter is either the first or the last. With only one
			// chapter, both tests are true.
			return m_pMediaPlayer->CurrentChapterLast() || m_pMediaPlayer->CurrentChapterFirst();
		}

		public unsafe bool IfCurrentChapterFirst()
		{
			return m_pMediaPlayer->CurrentChapterFirst();
		}

		public unsafe bool IfCurrentChapterLast()
		{
			return m_pMediaPlayer->CurrentChapterLast();
		}
		public unsafe bool SetGapTime(uint GapTime)
		{
			// Turns a gap time into a frame offset, using 25 per 1000 when m_mod is set and 30 per
			// 1000 otherwise. For example, 1000 gives 25 or 30, and 50 gives 1.25, which the cast
			// truncates to 1 (or 1.5 to 1). Any value under 40 gives 0 in the m_mod branch.
			if (m_pMediaPlayer->m_mod)
			{
				m_pMediaPlayer->m_offsetframe = (uint)(GapTime * 0.025);
			}
			else
			{
				// 30fps
				m_pMediaPlayer->m_offsetframe = (uint)(GapTime * 0.030);
			}
			return true;
		}

		/// <summary>
		/// 現在の再生エンジンが静止画再生エンジンかどうか確認する
		/// </summary>
		/// <returns>
		/// true:静止画再生エンジン
		/// flase:動画像再生エンジン
		/// </returns>
		public unsafe bool AssertStillPicture()
		{
			return m_pMediaPlayer->fStillPicture();
		}

		/// <summary>
		/// 現在の再生方式が圧縮の場合、Modがtrueの時分割射出したトラックはPALモードにする
		/// 射出するファイルがNTSCの場合、PALにして射出する
		/// </summary>
		/// <param name="ifPAL">PALかNTSCかのフラグ</param>
		public unsafe void SetMod(bool ifPAL)
		{
			m_pMediaPlayer->SetMod(ifPAL);
		}
		public unsafe void InitTimeLine()
		{
			m_pMediaPlayer->InitTimeLine();
		}

		/// <summary>
		/// 動作するときスクリーンセーバを止める
		/// </summary>
		public void PreventScreen()
		{
			m_pPowerM.PreventScreen();
		}

		/// <summary>
		/// スクリーンセーバーのスリープ状態のオンオフを解除する
		/// </summary>
		public void AllowScreen()
		{
			m_pPowerM.AllowScreen();
		}

		/// <summary>
		/// スクリーンセーバーのスリープ状態のオンオフを禁止する
		/// </summary>
		public void PreventTimerPower()
		{
		}

		/// <summary>
		/// スクリーンセーバーのスリープ状態のオンオフを解除する
		/// </summary>
		public void AllowTimerPower()
		{
		}

		/// <summary>
		/// スリープ管理クラスのスタート処理
		/// </summary>
		public void StartPowerManager()
		{
			// Registers this object as an IPowerObserverCLI, so the manager can then call SleepOn,
			// SleepRecover and ShutDownOn on it.
			m_pPowerM.Attcach(this);
		}

		/// <summary>
		/// スリープ管理クラスのストップ処理
		/// </summary>
		public void StopPowerManager()
		{
			m_pPowerM.Detach(this);
		}

		/// <summary>
		/// エラー状態および場所を取得する
		/// </summary>
		/// <param name="errorSource">エラー発生場所(FILE,DVBDM等)</param>
		/// <param name="errorType">エラー発生状態(OPEN,WRITE等)</param>
		public unsafe void GetLastError(ref int errorSource, ref int errorType)
		{
			// errorSource is always set to 1003, and the same value is written into the native
			// m_iLastError. Only errorType comes from the native player.
			CMediaPlayer *pMp = m_pMediaPlayer;
			errorSource = 1003;
			pMp->m_iLastError = 1003;
			errorType = pMp->m_iLastErrorType;
		}

		public virtual bool Notify(uint wParam)	 
		{				 
			return true;		  
		}

		public virtual string GetModelName()
		{
			return(m_ModelName);
		}

		public virtual void SleepOn()
		{
			// m_pWinHost stays null until CPreviewHwndHost.SetCallback calls SetWindowHost. A
			// sleep notification before that reaches no host.
			if( null != m_pWinHost )
				m_pWinHost.SleepOn(); 

		}

		public virtual void SleepRecover()
		{
		}

		public virtual void ShutDownOn()
		{
			// PostQuitMessage posts WM_QUIT with exit code 18 to the calling thread's message
			// queue, which ends that thread's message loop.
			PostQuitMessage(18);  
		}

		public unsafe IDrpExTimelinePreview* GetDrpTimelinePreview() 
		{
			// Returns null when there is no native player or its timeline field is zero. Otherwise
			// it reinterprets that field as the timeline preview interface.
			CMediaPlayer *pMp = m_pMediaPlayer;
			if( null == pMp )
			{
				return null;
			}
			if( 0 == pMp->m_timeline )
			{
				return null;
			}

            return (IDrpExTimelinePreview*)pMp->m_timeline;
		}

		public unsafe bool FreeResource()
		{
			return m_pMediaPlayer->FreeResource();
		}

		/// <summary>
		/// 表示幅を取得
		/// </summary>
		/// <returns>ビデオレンダラの表示幅を返却</returns>
		public unsafe uint GetWidth()
		{
			return m_pMediaPlayer->GetWidth();
		}
		/// <summary>
		///  表示高さを取得
		/// </summary>
		/// <returns>ビデオレンダラの表示高さを返却</returns>
		public unsafe uint GetHeight()
		{
				return m_pMediaPlayer->GetHeight();

		}

		/// <summary>
		/// 各チャプターの先頭IN点の場所を取得する
		/// </summary>
		/// <returns>フレーム単位の再生位置</returns>
		public unsafe long GetPosition(int ChapterIndex)
		{
			return ((long)m_pMediaPlayer->GetPosition(ChapterIndex));
		}

		/// <summary>
		/// t-materializeを使用しないためstringクラスからアンマネージドコードを使用して文字列に変換するルーチン
		/// DRP&CM共通でも使用できる
		/// </summary>
		///	<param name="s">string型</param>
		///	<returns>アンマネージド型の文字数のアドレス</returns>
		private unsafe ushort* GetUnmanagedString(string s)
		{
			ushort * PtrDesFileName = null;
			try
			{
				IntPtr p;
				// StringToHGlobalAuto copies the string into newly allocated unmanaged memory. The
				// caller owns the returned pointer and must release it with Marshal.FreeHGlobal.
				p = System.Runtime.InteropServices.Marshal.StringToHGlobalAuto(s);
				PtrDesFileName = (ushort*)p.ToPointer();
			}
			catch( System.ArgumentException e )
			{
				throw(e);
			}
			catch( System.OutOfMemoryException e )
			{
				throw(e);
			}
			return (PtrDesFileName);
		}
		/// <summary>
		/// プレビュー開始位置を設定する
		/// </summary>
		///	<param name="StartPosition">プレビュー開始位置</param>	
		public void SetPosition( long StartPosition)
		////////////////////////////////////////////////////////////////////////
		{
			// 開始位置を退避しておく
			// プレビュー開始位置を一時保存
			m_StartPosition = StartPosition;
		}

		public void Dispose()
		{
			Dispose(true);
			// Once Dispose(true) has run, the finalizer is suppressed so cleanup does not run a
			// second time during garbage collection.
			GC.SuppressFinalize(this);
		}
	}

	/// <summary>
	/// Callback signature used by CPreviewHwndHost to pass a message id and two parameters out of
	/// the host.
	/// </summary>
	public delegate ulong CallbackFunc(uint msgid, ulong param1, ulong param2);

	/// <summary>
	/// Orientation values 1 to 8 follow the EXIF orientation order, and 0 means no rotation.
	/// RotatePicture casts them directly to the native enum, so the numbers must match it.
	/// </summary>
	public enum STILL_IMAGE_ORIENTATION : int
	{
		DRP_STILL_IMAGE_ORIENTATION_ORIGINAL = 0,
		DRP_STILL_IMAGE_ORIENTATION_TOP_LEFT = 1,
		DRP_STILL_IMAGE_ORIENTATION_TOP_RIGHT = 2,
		DRP_STILL_IMAGE_ORIENTATION_BTM_RIGHT = 3,
		DRP_STILL_IMAGE_ORIENTATION_BTM_LEFT = 4,
		DRP_STILL_IMAGE_ORIENTATION_LEFT_TOP = 5,
		DRP_STILL_IMAGE_ORIENTATION_RIGHT_TOP = 6,
		DRP_STILL_IMAGE_ORIENTATION_RIGHT_BTM = 7,
		DRP_STILL_IMAGE_ORIENTATION_LEFT_BTM = 8,
	}

	//##############################################################
	public unsafe partial class CPreviewHwndHost : System.Windows.Interop.HwndHost
	{
		private int m_width;
		private int m_height;
		private int m_topLeftX;
		private int m_topLeftY;
		private const string m_ClassName = "HwndHostWnd.Class";
		private PlayerWrapper m_pEditor;
		private HWND__* m_hWnd;
		private HWND__* m_hWndParent;
		private CallbackFunc m_pCallbackFunc;
		private bool    m_isWindowChange;

		/// <summary>
		/// HwndHostから派生して、ウィンドウハンドルを作成する
		/// </summary>
		//////////////////////////////////////////////////////////////////////
		public CPreviewHwndHost(int topLeftX, int topLeftY, int width, int height)
		{
			m_width = width;
			m_height = height;
			m_topLeftX = topLeftX;
			m_topLeftY = topLeftY;
			m_pEditor = null;
			m_hWnd = null;
			m_hWndParent = null;
			m_pCallbackFunc = null;
			try
			{
				m_isWindowChange = false;
			}
			catch
			{
				base.Dispose(true);
				throw;
			}

		}
		public void SetManagedClass( PlayerWrapper pEditor)
		{
			m_pEditor = pEditor;
		}
		/// <summary>
		/// Requires SetManagedClass to have run first, because it calls SetWindowHost on m_pEditor.
		/// With no player set, this throws a NullReferenceException.
		/// </summary>
		public void SetCallback(CallbackFunc callback)
		{
			m_pCallbackFunc = callback;
			m_pEditor.SetWindowHost(this);
		}
		
		public void SleepOn()
		{
			// With no callback registered, a sleep notice is dropped. Otherwise the callback
			// receives message id 0x46C and zero for both parameters.
			if(null!=m_pCallbackFunc)
			{
				m_pCallbackFunc(0x46C,0,0);
			}

		}

		/// <summary>
		/// ウィンドウハンドルを破棄する
		/// </summary>
		/// <param name="hwnd">ウィンドウハンドル自身のオブジェクト</param>
		//////////////////////////////////////////////////////////////////////
		protected override void DestroyWindowCore(HandleRef hwnd)
		{
			hwnd.ToString();
		}

		protected override void OnWindowPositionChanged(Rect rcBoundingBox)
		{
			// Skipped while m_isWindowChange is set or when no player is attached. For example,
			// bounds Left 10, Top 20, Right 650, Bottom 500 become SetPreviewRect(0, 0, 640, 480).
			// The double edges are cast to int before subtracting, so fractions are dropped.
			if(!m_isWindowChange && null != m_pEditor)
			{
				int bottom = (int)rcBoundingBox.Bottom;
				int right = (int)rcBoundingBox.Right;
				m_pEditor.SetPreviewRect( 0, 0, right-(int)rcBoundingBox.Left, bottom-(int)rcBoundingBox.Top);
			}

			// The base handler runs after the player has been resized, whether or not the resize
			// happened.
			base.OnWindowPositionChanged (rcBoundingBox);
		}

		/// <summary>
		/// Backing field for KeyboardInputSite. It is null until WPF or a caller sets it.
		/// </summary>
		private System.Windows.Interop.IKeyboardInputSite site;
		public virtual System.Windows.Interop.IKeyboardInputSite KeyboardInputSite
		{
			get { return site; }
			set { site = value; }
		}
	}
}

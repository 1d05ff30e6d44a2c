using System;

namespace MELVALOR.IO.Cache
{
	/// <summary>
	/// キャッシュクラスの基本クラス
	/// </summary>
	internal abstract class CacheBase
	{
		/// <summary>
		/// 現在のキャッシュが有効か調べます
		/// </summary>
		public bool IsValidity{
			get{
				// Valid only while the current local time is strictly before the expiry; a new
				// instance is therefore invalid until the first update.
				return DateTime.Now < _ValidityTime;
			}
		}

		private DateTime _ValidityTime;
		private int _CacheValidityInterval;

		/// <summary>
		/// キャッシュクラスの新しいインスタンスを初期化します。
		/// </summary>
		/// <param name="CacheValidityInterval">キャッシュの有効時間</param>
		public CacheBase(int CacheValidityInterval)
		{
			_ValidityTime = DateTime.MinValue;
			_CacheValidityInterval = CacheValidityInterval;
		}

		/// <summary>
		/// キャッシュの有効時間を更新します。
		/// </summary>
		protected void ValidityTimeUpdate(){
			// The interval is in seconds and is counted from the moment of the update, so each
			// update restarts the full window.
			_ValidityTime = DateTime.Now.AddSeconds(_CacheValidityInterval);
		}

		/// <summary>
		/// キャッシュを無効化します。
		/// </summary>
		public void Refresh(){
			// Setting the expiry back to MinValue makes IsValidity false without clearing the
			// stored values.
			_ValidityTime = DateTime.MinValue;
		}
	}
}

using System;
using System.IO;
using MELVALOR.Net;

namespace MELVALOR.IO
{
	/// <summary>
	/// ネットワーク上のファイルに対するストリームを管理するクラスです
	/// </summary>
	public class FileStream:System.IO.Stream
	{
		/// <summary>
		/// データを読み取ることができる場合は true。それ以外の場合は false。
		/// </summary>
		public override bool CanRead{
			get{
				return _CanRead;
			}
		}

		/// <summary>
		/// 現在のストリーム インスタンスがシークをサポートしている場合は true。それ以外の場合は false。
		/// </summary>
		public override bool CanSeek{
			get{
				// Seeking is allowed only for the read stream, which is fully buffered in memory.
				return _CanRead;
			}
		}

		/// <summary>
		/// 現在のストリームが書き込みをサポートしている場合は true。それ以外の場合は false。
		/// </summary>
		public override bool CanWrite{
			get{
				return _CanWrite;
			}
		}

		/// <summary>
		/// 現在のストリームにあるすべてのバッファを、バッキング ストアにフラッシュし、バッファをクリアします。
		/// </summary>
		public override void Flush(){
			
		}

		/// <summary>
		/// ストリームのバイト単位の長さを取得します。
		/// </summary>
		public override long Length{
			get{
				return _BaseStream.Length;
			}
		}

		/// <summary>
		/// ストリーム内の現在の位置を取得または設定します。
		/// </summary>
		public override long Position{
			get{
				return _BaseStream.Position;
			}
			set{
				_BaseStream.Position = value;
			}
		}

		private System.IO.MemoryStream _BaseStream;
		private FileInfo _FileInfo;
		private bool _CanRead;
		private bool _CanWrite;

		//ReadStreamの場合
		internal FileStream(System.IO.MemoryStream BaseStream){
			this._BaseStream = BaseStream;
			this._CanRead = true;
			this._CanWrite = false;
			// The download buffer is rewound, so reading starts at the first byte.
			_BaseStream.Position = 0;
		}
		//WriteStreamの場合
		internal FileStream(FileInfo FileInfo){
			this._BaseStream = new System.IO.MemoryStream();
			this._FileInfo = FileInfo;
			this._CanRead = false;
			this._CanWrite = true;
		}

		/// <summary>
		/// ストリーム内の位置を設定します。
		/// </summary>
		/// <param name="offset">origin パラメータに対する相対的なバイト オフセット。</param>
		/// <param name="origin">参照ポイントとして使用する、SeekOrigin 型の値。</param>
		public override long Seek(long offset, SeekOrigin origin){
			if(CanSeek){
				return _BaseStream.Seek(offset,origin);
			}else{
				throw new System.NotSupportedException();
			}
		}

		/// <summary>
		/// ストリームの現在の長さを変更します。
		/// </summary>
		/// <param name="value">ストリームに必要な長さを示す値。</param>
		public override void SetLength(long value){
			throw new NotSupportedException();
		}

		/// <summary>
		/// バイトを読み取り、ストリーム内の位置を指定されたバイト数だけ進めます。
		/// </summary>
		/// <param name="buffer">バイトを読み取り先であるバッファ。</param>
		/// <param name="offset">バイトの読み取りを開始する、バッファのオフセット。</param>
		/// <param name="count">現在のストリームから読み取るバイト数。</param>
		public override int Read(byte[] buffer, int offset, int count){
			if(CanRead){
				return _BaseStream.Read(buffer,offset,count);
			}else{
				throw new System.NotSupportedException();
			}
		}

		/// <summary>
		/// バイトを書き込み、ストリーム内の現在位置を指定されたバイト数だけ進めます。
		/// </summary>
		/// <param name="buffer">ストリームに書き込む対象であるバッファ。</param>
		/// <param name="offset">バイトの書き込みが始まるバッファ内の位置。</param>
		/// <param name="count">バッファからストリームに書き込むバイト数。</param>
		public override void Write(byte[] buffer, int offset, int count){
			if(CanWrite){
				this._BaseStream.Write(buffer,offset,count);
			}else{
				throw new System.NotSupportedException();
			}
		}

		/// <summary>
		/// 現在のストリームを閉じ、ストリームに関連付けられている初期メモリストリームを解放します。
		/// </summary>
		public override void Close(){
			if(_CanWrite){//コネクションを確立して、データを送る
				// The buffer is copied into a new stream, rewound so the upload starts at its
				// first byte.
				using(System.IO.MemoryStream Stream = new System.IO.MemoryStream()){
					_BaseStream.WriteTo(Stream);
					Stream.Position = 0;

					// The upload happens here; if it throws, the base stream is not closed.
					this._FileInfo.SaveFileData(Stream);
				}
			}
			this._BaseStream.Close();
		}
	}
}

namespace DRADEVIO.bt.psda.Plugin.HDDBK {
    /// <summary>
    ///   ローカライズされた文字列などを検索するための、厳密に型指定されたリソース クラスです。
    /// </summary>
    // このクラスは StronglyTypedResourceBuilder クラスが ResGen
    // または Visual Studio のようなツールを使用して自動生成されました。
    // メンバーを追加または削除するには、.ResX ファイルを編集して、/str オプションと共に
    // ResGen を実行し直すか、または VS プロジェクトをビルドし直します。
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Message {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Message() {
        }
        
        /// <summary>
        ///   このクラスで使用されているキャッシュされた ResourceManager インスタンスを返します。
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("DRADEVIO.bt.psda.Plugin.HDDBK.Message", typeof(Message).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   厳密に型指定されたこのリソース クラスを使用して、すべての検索リソースの現在のスレッドの CurrentUICulture プロパティをオーバーライドします。
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   HDD抹消レポートインターフェイスプラグイン に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string AppName {
            get {
                return ResourceManager.GetString("AppName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   抹消レポートフォルダの作成に失敗しました。機能を使ったフォルダの再指定・フォルダを変えて出力する・プロセスを終了する、のいずれかで再度お試し願います。 に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string CommonErr_CreateFolder {
            get {
                return ResourceManager.GetString("CommonErr_CreateFolder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   選択された機器の抹消レポート作成に失敗しました。 に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string ExecuteErr_CreateProcess {
            get {
                return ResourceManager.GetString("ExecuteErr_CreateProcess", resourceCulture);
            }
        }
        
        /// <summary>
        ///   将来対象外となる機器が混じっているため、抹消レポート作成に失敗しました。一行ごとの実行でご確認願います。 に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string ExecuteErr_CreateProcess_Admin {
            get {
                return ResourceManager.GetString("ExecuteErr_CreateProcess_Admin", resourceCulture);
            }
        }
        
        /// <summary>
        ///   HDDBK Viewer は多重に起動できません。 に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string ExecuteErr_HDDBK_Executing {
            get {
                return ResourceManager.GetString("ExecuteErr_HDDBK_Executing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   抹消レポート出力先フォルダが正しく設定されておりません。 に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string ExecuteErr_InvalidReportFolder {
            get {
                return ResourceManager.GetString("ExecuteErr_InvalidReportFolder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   ネットワーク上の別のワークステーションがファイルを閲覧中の可能性があります。クローズできたかご確認願います。 に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string ExecuteErr_ProcessBusy {
            get {
                return ResourceManager.GetString("ExecuteErr_ProcessBusy", resourceCulture);
            }
        }
        
        /// <summary>
        ///   抹消レポートインターフェイスで抹消レポートを作成する機器を選択していただいてもかまいません。
        ///メニューオプション：設定により、抹消レポートフォルダを指定していただけます。
        ///ハードディスク抹消レポートインターフェイスプラグインで作成するフォルダの変更をする場合は、レポートを参照するの後の回転グループ「 に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Option_HDDBK_DlgDescription {
            get {
                return ResourceManager.GetString("Option_HDDBK_DlgDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   抹消レポートは多重に実行できません。 に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Option_HDDBK_Executing {
            get {
                return ResourceManager.GetString("Option_HDDBK_Executing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   PSDAHelp14\div17.2\lsms_div14_06_ts.htm に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Option_Help_Path {
            get {
                return ResourceManager.GetString("Option_Help_Path", resourceCulture);
            }
        }
        
        /// <summary>
        ///   mk:@MSITStore:$INSTALLDIR$\PSDAHelp14\div17.2\lsms_div171402.chm::/lsms_div14_06_ts.htm に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Option_Help_URL {
            get {
                return ResourceManager.GetString("Option_Help_URL", resourceCulture);
            }
        }
        
        /// <summary>
        ///   作成する に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Option_ReportCreate {
            get {
                return ResourceManager.GetString("Option_ReportCreate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   ハードディスク抹消レポートインターフェイスプラグイン に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Option_Title {
            get {
                return ResourceManager.GetString("Option_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   ヘルプファイルが見つかりませんでした。
        ///ヘルプURLを確認してください。 に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string OptionErr_HelpFound {
            get {
                return ResourceManager.GetString("OptionErr_HelpFound", resourceCulture);
            }
        }
        
        /// <summary>
        ///   参照を押して、レポートを入力してください。 に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string OptionErr_InputPath {
            get {
                return ResourceManager.GetString("OptionErr_InputPath", resourceCulture);
            }
        }
        
        /// <summary>
        ///   機器を接続しているドライブは使用できません。 に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string OptionErr_InvalidDrive {
            get {
                return ResourceManager.GetString("OptionErr_InvalidDrive", resourceCulture);
            }
        }
        
        /// <summary>
        ///   英字をご確認ください。 に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string OptionErr_InvalidLetter {
            get {
                return ResourceManager.GetString("OptionErr_InvalidLetter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   抹消レポートフォルダの設定に失敗しました。機器選択ボックスにて機器を選択する・フォルダ設定を適切にして再度実行 のいずれかでお試し願います。 に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string OptionErr_Setting {
            get {
                return ResourceManager.GetString("OptionErr_Setting", resourceCulture);
            }
        }
        
        /// <summary>
        ///   復元処理を行います。よろしいですか？ に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Restore_StartWarning {
            get {
                return ResourceManager.GetString("Restore_StartWarning", resourceCulture);
            }
        }
    }
}

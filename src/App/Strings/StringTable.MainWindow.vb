' String table entries used by WordToVerticalEpub/MainForm.vb, WordToVerticalEpub/AppUserSettings.vb, EpubValidation/ValidationReportForm.vb, EpubValidation/SettingsForm.vb, EpubValidation/ActivationForm.vb, EpubValidation/EpubCheckRunner.vb and EpubValidation/EpubReport.vb.
Namespace App.Strings
    Partial Friend NotInheritable Class StringTable
        ''' <summary>
        ''' Returns the validator's name as plain ASCII. The same name is also written literally
        ''' inside many longer messages below, for example 651, 683, 917 and 921, so renaming it
        ''' here does not change them.
        ''' </summary>
        Public Shared Function GetString448() As String
            Return "EPUBCheck"
        End Function

        Public Shared Function GetString597() As String
            Return "ライセンス認証"
        End Function

        ''' <summary>
        ''' This differs from 597 only by the missing 認証 (activation), giving a shorter label for
        ''' the license itself rather than for the act of activating it.
        ''' </summary>
        Public Shared Function GetString603() As String
            Return "ライセンス"
        End Function

        Public Shared Function GetString616() As String
            Return "かんたん縦書きコンバータ"
        End Function

        Public Shared Function GetString617() As String
            Return "ヘルプ"
        End Function

        Public Shared Function GetString618() As String
            Return "設定"
        End Function

        Public Shared Function GetString619() As String
            Return "Word 原稿"
        End Function

        Public Shared Function GetString620() As String
            Return "参照..."
        End Function

        Public Shared Function GetString621() As String
            Return "表紙画像"
        End Function

        Public Shared Function GetString622() As String
            Return "タイトル"
        End Function

        Public Shared Function GetString623() As String
            Return "サブタイトル"
        End Function

        Public Shared Function GetString624() As String
            Return "著者名"
        End Function

        Public Shared Function GetString625() As String
            Return "出力先"
        End Function

        ''' <summary>
        ''' A hyphen holds the place of the count before any measurement. The other states of the
        ''' same label are 911 (measuring), 912 and 913 around a number, and 915 (failed).
        ''' </summary>
        Public Shared Function GetString626() As String
            Return "文字数: -"
        End Function

        Public Shared Function GetString627() As String
            Return "本文の変換"
        End Function

        ''' <summary>
        ''' This option has a sibling description in 642, as do 629 with 643, 632 with 644, 633 with
        ''' 645, 634 with 646, 636 with 647 and 637 with 648. Editing one half of a pair without the
        ''' other leaves the label and its explanation out of step.
        ''' </summary>
        Public Shared Function GetString628() As String
            Return "半角英数字を自動で縦中横にする"
        End Function

        Public Shared Function GetString629() As String
            Return "数字を漢数字に変換する"
        End Function

        ''' <summary>
        ''' Of the three text-conversion choices (628, 629 and this one), this is the only one
        ''' without a matching description entry.
        ''' </summary>
        Public Shared Function GetString630() As String
            Return "変換しない"
        End Function

        Public Shared Function GetString631() As String
            Return "目次"
        End Function

        Public Shared Function GetString632() As String
            Return "見出しから目次を作成する"
        End Function

        Public Shared Function GetString633() As String
            Return "Word の目次を優先する"
        End Function

        Public Shared Function GetString634() As String
            Return "見出し 1 ごとにファイルを分ける"
        End Function

        Public Shared Function GetString635() As String
            Return "タイトルページ"
        End Function

        Public Shared Function GetString636() As String
            Return "タイトルページを自動作成する"
        End Function

        Public Shared Function GetString637() As String
            Return "Word の 1 ページ目をタイトルページにする"
        End Function

        Public Shared Function GetString638() As String
            Return "タイトルページなし"
        End Function

        Public Shared Function GetString639() As String
            Return "既定値に戻す"
        End Function

        ''' <summary>
        ''' Tells the user that the author name, the file selections and the license survive a
        ''' reset. Any change to what the reset actually clears must be reflected in this sentence.
        ''' </summary>
        Public Shared Function GetString640() As String
            Return "変換オプションとウィンドウサイズを初期設定に戻します（著者名・ファイルの指定・ライセンスは変わりません）。"
        End Function

        Public Shared Function GetString641() As String
            Return "縦書きの本文で、数字や英字をどのように表示するかを選びます。"
        End Function

        ''' <summary>
        ''' The parenthesis spells out the term 縦中横 (horizontal-in-vertical) for the user. It says
        ''' only short runs such as two-digit numbers are affected, which describes the option's
        ''' behaviour rather than enforcing any length.
        ''' </summary>
        Public Shared Function GetString642() As String
            Return "2 桁の数字など短い半角英数字を、縦中横（縦書きの中で横に並べる表示）にします。"
        End Function

        Public Shared Function GetString643() As String
            Return "半角の数字を漢数字（一、二、三…）に置き換えます。"
        End Function

        Public Shared Function GetString644() As String
            Return "見出しスタイルの付いた段落から目次を作成します。"
        End Function

        Public Shared Function GetString645() As String
            Return "Word 文書に目次がある場合は、その目次を使います。"
        End Function

        Public Shared Function GetString646() As String
            Return "見出し 1 の位置で本文を別々のファイルに分けます。"
        End Function

        Public Shared Function GetString647() As String
            Return "タイトル・サブタイトル・著者名からタイトルページを作成します。"
        End Function

        Public Shared Function GetString648() As String
            Return "Word 文書の最初のページを、そのままタイトルページとして使います。"
        End Function

        Public Shared Function GetString649() As String
            Return "EPUB に変換"
        End Function

        Public Shared Function GetString650() As String
            Return "EPUB 検査"
        End Function

        Public Shared Function GetString651() As String
            Return "EPUBCheck で検証"
        End Function

        Public Shared Function GetString652() As String
            Return "Word 原稿を選んで「EPUB に変換」を押してください。"
        End Function

        Public Shared Function GetString653() As String
            Return "ログ"
        End Function

        ''' <summary>
        ''' Unlike its Japanese neighbours, this is a lowercase ASCII token, the same style as
        ''' auto-tcy in 637 and none in 665. Editing it alters a value that code may compare
        ''' against, not a caption.
        ''' </summary>
        Public Shared Function GetString654() As String
            Return "kanji-numbers"
        End Function

        ''' <summary>
        ''' This is an ASCII token in the same family as generate in 641 and none in 665, not
        ''' display text.
        ''' </summary>
        Public Shared Function GetString655() As String
            Return "word-first-page"
        End Function

        Public Shared Function GetString656() As String
            Return "オプションを既定値に戻しました。"
        End Function

        ''' <summary>
        ''' This string opens a full-width parenthesis that 659 closes, so the window size must be
        ''' placed between the two. For example, 657 &amp; "900 x 700" &amp; 659 reads as a single
        ''' sentence ending in "）".
        ''' </summary>
        Public Shared Function GetString657() As String
            Return "オプションを既定値に戻しました（ウィンドウサイズ: "
        End Function

        ''' <summary>
        ''' This is the full-width closing parenthesis, matching the full-width opening one at the
        ''' end of 657. Using an ASCII ")" here would produce mismatched brackets.
        ''' </summary>
        Public Shared Function GetString659() As String
            Return "）"
        End Function

        Public Shared Function GetString660() As String
            Return "ライセンス: Pro 版（認証済み）"
        End Function

        Public Shared Function GetString661() As String
            Return "ライセンス情報"
        End Function

        ''' <summary>
        ''' The 15,000 limit is written into this text, and into 914 and the message in 946, as a
        ''' literal. Changing the enforced limit elsewhere does not update any of these captions.
        ''' </summary>
        Public Shared Function GetString662() As String
            Return "ライセンス: 無料版（15,000 文字まで）"
        End Function

        Public Shared Function GetString663() As String
            Return "このパソコンではライセンス認証が完了しています。"
        End Function

        Public Shared Function GetString664() As String
            Return "文字数の制限なしで変換できます。"
        End Function

        Public Shared Function GetString665() As String
            Return "ライセンス認証が完了しました。"
        End Function

        Public Shared Function GetString666() As String
            Return "Word 文書（.docx）をドロップしてください。"
        End Function

        Public Shared Function GetString667() As String
            Return "ドラッグ＆ドロップ"
        End Function

        ''' <summary>
        ''' Entries ending in ": ", such as this one and 230, 238, 278, 294 and 318, are prefixes
        ''' with a detail (a file name or an error message) appended straight after the colon and
        ''' space.
        ''' </summary>
        Public Shared Function GetString668() As String
            Return "Word 原稿を読み込みました: "
        End Function

        Public Shared Function GetString669() As String
            Return "表紙画像（.jpg / .jpeg / .png）をドロップしてください。"
        End Function

        Public Shared Function GetString670() As String
            Return "表紙画像を設定しました: "
        End Function

        Public Shared Function GetString671() As String
            Return ".epub"
        End Function

        Public Shared Function GetString672() As String
            Return "文書のプロパティを読み取れませんでした: "
        End Function

        Public Shared Function GetString673() As String
            Return "Word 原稿を選択"
        End Function

        ''' <summary>
        ''' This uses the WinForms file-dialog filter syntax: a description, then "|", then a
        ''' pattern. 254 puts three patterns in one pair separated by semicolons, so all three image
        ''' types are listed together.
        ''' </summary>
        Public Shared Function GetString674() As String
            Return "Word 文書 (*.docx)|*.docx"
        End Function

        Public Shared Function GetString675() As String
            Return "表紙画像を選択"
        End Function

        Public Shared Function GetString676() As String
            Return "画像ファイル (*.jpg;*.jpeg;*.png)|*.jpg;*.jpeg;*.png"
        End Function

        Public Shared Function GetString677() As String
            Return "EPUB の保存先を指定"
        End Function

        Public Shared Function GetString678() As String
            Return "EPUB ファイル (*.epub)|*.epub"
        End Function

        ''' <summary>
        ''' Unlike 234, 646 and 654 to 662, this extension has no leading dot, which suits dialog
        ''' default-extension settings. The dotted forms match what Path.GetExtension returns. The
        ''' two forms are not interchangeable.
        ''' </summary>
        Public Shared Function GetString679() As String
            Return "epub"
        End Function

        Public Shared Function GetString680() As String
            Return "電子書籍ビューアが見つかりました。"
        End Function

        Public Shared Function GetString681() As String
            Return "電子書籍ビューアが見つかりません。「設定」から場所を指定できます。"
        End Function

        Public Shared Function GetString682() As String
            Return "電子書籍ビューアの検出に失敗しました: "
        End Function

        Public Shared Function GetString683() As String
            Return "EPUBCheck が見つかりました。"
        End Function

        Public Shared Function GetString684() As String
            Return "EPUBCheck が見つかりません。「設定」から場所を指定できます。"
        End Function

        Public Shared Function GetString685() As String
            Return "Java が見つかりません。EPUBCheck の実行には Java が必要です。"
        End Function

        Public Shared Function GetString686() As String
            Return "EPUBCheck の検出に失敗しました: "
        End Function

        Public Shared Function GetString687() As String
            Return "設定を更新しました。"
        End Function

        ''' <summary>
        ''' This is phrased as a yes/no question, so it reads correctly only in a dialog that offers
        ''' yes/no answers after one of the not-found messages in 274 or 286.
        ''' </summary>
        Public Shared Function GetString688() As String
            Return "設定画面を開いて場所を指定しますか？"
        End Function

        Public Shared Function GetString689() As String
            Return "先に EPUB への変換を実行してください。"
        End Function

        Public Shared Function GetString690() As String
            Return "電子書籍ビューアが見つかりません。"
        End Function

        Public Shared Function GetString691() As String
            Return "電子書籍ビューアが見つかりませんでした。設定を確認してください。"
        End Function

        Public Shared Function GetString692() As String
            Return "ビューアで開きました: "
        End Function

        Public Shared Function GetString693() As String
            Return "ビューアの起動に失敗しました: "
        End Function

        Public Shared Function GetString694() As String
            Return "原因不明のエラーが発生しました。"
        End Function

        Public Shared Function GetString695() As String
            Return "ファイルへのアクセスが拒否されました。ファイルがほかのアプリで開かれていないか、保存先に書き込みできるかを確認してください。"
        End Function

        ''' <summary>
        ''' 330 to 342 are plain-language explanations for broad error categories (access denied,
        ''' memory, unreadable document, file I/O). They carry no placeholder, so no exception
        ''' detail is shown with them.
        ''' </summary>
        Public Shared Function GetString696() As String
            Return "メモリが不足しています。ほかのアプリを閉じてから、もう一度お試しください。"
        End Function

        Public Shared Function GetString697() As String
            Return "Word 文書の内容を読み取れませんでした。ファイルが壊れていないか確認してください。"
        End Function

        Public Shared Function GetString698() As String
            Return "ファイルの読み書き中にエラーが発生しました。ファイルがほかのアプリで開かれていないか確認してください。"
        End Function

        ''' <summary>
        ''' A composite format string. Placeholder 0 takes a date/time shown as 24-hour HH:mm:ss,
        ''' and placeholder 1 takes the message. For example, 14:05:09 and "変換中..." give "[14:05:09]
        ''' 変換中...".
        ''' </summary>
        Public Shared Function GetString699() As String
            Return "[{0:HH:mm:ss}] {1}"
        End Function

        ''' <summary>
        ''' Identical to 924. The two are separate entries, so editing one leaves the other
        ''' unchanged.
        ''' </summary>
        Public Shared Function GetString708() As String
            Return " / 警告: "
        End Function

        Public Shared Function GetString709() As String
            Return " / 情報: "
        End Function

        Public Shared Function GetString911() As String
            Return "文字数: 計測中..."
        End Function

        Public Shared Function GetString912() As String
            Return "文字数: "
        End Function

        ''' <summary>
        ''' Starts with a space so that 912 &amp; count &amp; this reads "文字数: 16,200 文字" when the
        ''' count has been formatted with CountFormat.
        ''' </summary>
        Public Shared Function GetString913() As String
            Return " 文字"
        End Function

        ''' <summary>
        ''' Meant to follow the count text from 912 and 913. Like 662, it states the free-tier limit
        ''' as fixed text.
        ''' </summary>
        Public Shared Function GetString914() As String
            Return "（無料版の上限 15,000 文字を超えています）"
        End Function

        Public Shared Function GetString915() As String
            Return "文字数: 計測できませんでした"
        End Function

        Public Shared Function GetString916() As String
            Return "文字数の計測に失敗しました: "
        End Function

        Public Shared Function GetString917() As String
            Return "EPUBCheck と Java が見つかりません。"
        End Function

        Public Shared Function GetString918() As String
            Return "EPUBCheck が見つかりません。"
        End Function

        ''' <summary>
        ''' Identical to 685. The two are separate entries, so editing one leaves the other
        ''' unchanged.
        ''' </summary>
        Public Shared Function GetString919() As String
            Return "Java が見つかりません。EPUBCheck の実行には Java が必要です。"
        End Function

        Public Shared Function GetString920() As String
            Return "EPUBCheck または Java が見つからないため、検証を実行できません。"
        End Function

        Public Shared Function GetString921() As String
            Return "EPUBCheck で検証中..."
        End Function

        Public Shared Function GetString922() As String
            Return "EPUBCheck による検証を開始します。"
        End Function

        ''' <summary>
        ''' The leading " / " on 924 and 925 lets them follow a number directly. For example, errors
        ''' 2, warnings 1 and exit code 1 join as "EPUBCheck の結果 エラー: 2 / 警告: 1 / 終了コード: 1".
        ''' </summary>
        Public Shared Function GetString923() As String
            Return "EPUBCheck の結果 エラー: "
        End Function

        Public Shared Function GetString924() As String
            Return " / 警告: "
        End Function

        Public Shared Function GetString925() As String
            Return " / 終了コード: "
        End Function

        ''' <summary>
        ''' 926, 927 and 928 are three outcomes in decreasing severity. 929 and 930 are the failure
        ''' forms, with 930 taking an appended detail.
        ''' </summary>
        Public Shared Function GetString926() As String
            Return "EPUBCheck: エラーがあります"
        End Function

        Public Shared Function GetString927() As String
            Return "EPUBCheck: 警告があります"
        End Function

        Public Shared Function GetString928() As String
            Return "EPUBCheck: 問題は見つかりませんでした"
        End Function

        Public Shared Function GetString929() As String
            Return "EPUBCheck の実行に失敗しました"
        End Function

        Public Shared Function GetString930() As String
            Return "EPUBCheck の実行に失敗しました: "
        End Function

        Public Shared Function GetString931() As String
            Return "Java と EPUBCheck の設定を確認してください。"
        End Function

        ''' <summary>
        ''' 932 to 935 form an overwrite prompt: a statement, a question, the consequence of
        ''' answering No, and the dialog title. 934 names the いいえ button, so it assumes a Yes/No box
        ''' with Japanese button labels.
        ''' </summary>
        Public Shared Function GetString932() As String
            Return "出力先に同じ名前のファイルがあります。"
        End Function

        Public Shared Function GetString933() As String
            Return "上書きしますか？"
        End Function

        Public Shared Function GetString934() As String
            Return "「いいえ」を選ぶと変換を中止します。"
        End Function

        Public Shared Function GetString935() As String
            Return "上書きの確認"
        End Function

        Public Shared Function GetString936() As String
            Return "変換を中止しました"
        End Function

        ''' <summary>
        ''' Takes an appended path, as does 938. Both log which file the overwrite decision applied
        ''' to.
        ''' </summary>
        Public Shared Function GetString937() As String
            Return "上書きしないため変換を中止しました: "
        End Function

        Public Shared Function GetString938() As String
            Return "既存のファイルを上書きします: "
        End Function

        Public Shared Function GetString939() As String
            Return "出力先のパスが正しくありません。"
        End Function

        Public Shared Function GetString940() As String
            Return "出力先エラー"
        End Function

        Public Shared Function GetString941() As String
            Return "変換中..."
        End Function

        Public Shared Function GetString942() As String
            Return "無料版の文字数上限により変換を中止しました"
        End Function

        Public Shared Function GetString943() As String
            Return "Pro 版のライセンス認証をすると、文字数の制限なしで変換できます。"
        End Function

        ''' <summary>
        ''' This combines with 945 as prefix &amp; count &amp; 945 &amp; limit. For example, 16,200
        ''' and 15,000 give "…原稿: 16,200 文字 / 上限: 15,000".
        ''' </summary>
        Public Shared Function GetString944() As String
            Return "無料版の上限を超えたため変換を中止しました。原稿: "
        End Function

        Public Shared Function GetString945() As String
            Return " 文字 / 上限: "
        End Function

        Public Shared Function GetString946() As String
            Return "無料版の文字数上限"
        End Function

        ''' <summary>
        ''' These use composite-format placeholders, unlike the appended-prefix style of 949 to 952.
        ''' They must go through String.Format, or the literal "{0}" will be shown.
        ''' </summary>
        Public Shared Function GetString947() As String
            Return "セクション数: {0}"
        End Function

        Public Shared Function GetString948() As String
            Return "目次項目数: {0}"
        End Function

        Public Shared Function GetString949() As String
            Return "目次の作成元: "
        End Function

        Public Shared Function GetString950() As String
            Return "検証メッセージ: "
        End Function

        Public Shared Function GetString951() As String
            Return "警告: "
        End Function

        Public Shared Function GetString952() As String
            Return "出力ファイル: "
        End Function

        Public Shared Function GetString953() As String
            Return "変換が完了しました"
        End Function

        ''' <summary>
        ''' 953 reports a plain completion. This entry announces that an EPUB check follows, and 958
        ''' to 961 then report the combined result.
        ''' </summary>
        Public Shared Function GetString954() As String
            Return "変換が完了しました。続けて EPUB を検査します。"
        End Function

        Public Shared Function GetString955() As String
            Return "変換時の警告: "
        End Function

        Public Shared Function GetString956() As String
            Return "変換時の検証: "
        End Function

        ''' <summary>
        ''' Identical to 971. Together with 972 to 974, which each begin with " / ", it can build a
        ''' line such as "検査結果 エラー: 0 / ルビ: 12 / 縦中横: 3 / 未変換の記法: 1".
        ''' </summary>
        Public Shared Function GetString957() As String
            Return "検査結果 エラー: "
        End Function

        ''' <summary>
        ''' 958, 959 and 960 map check results to errors, warnings and clean. 961 covers the case
        ''' where the EPUB was written but the check could not run, which 963 explains further.
        ''' </summary>
        Public Shared Function GetString958() As String
            Return "変換完了（検査でエラーが見つかりました）"
        End Function

        Public Shared Function GetString959() As String
            Return "変換完了（検査で警告があります）"
        End Function

        Public Shared Function GetString960() As String
            Return "変換完了（検査で問題は見つかりませんでした）"
        End Function

        Public Shared Function GetString961() As String
            Return "変換完了（検査を実行できませんでした）"
        End Function

        Public Shared Function GetString962() As String
            Return "EPUB の検査に失敗しました: "
        End Function

        Public Shared Function GetString963() As String
            Return "EPUB は作成されましたが、検査を実行できませんでした。"
        End Function

        Public Shared Function GetString964() As String
            Return "「EPUB 検査」ボタンでもう一度検査できます。"
        End Function

        Public Shared Function GetString965() As String
            Return "EPUBCheck やビューアでも内容を確認できます。"
        End Function

        Public Shared Function GetString966() As String
            Return "変換完了"
        End Function

        Public Shared Function GetString967() As String
            Return "変換に失敗しました"
        End Function

        Public Shared Function GetString968() As String
            Return "変換エラー"
        End Function

        Public Shared Function GetString969() As String
            Return "EPUB を検査中..."
        End Function

        Public Shared Function GetString970() As String
            Return "EPUB の検査を開始します。"
        End Function

        Public Shared Function GetString971() As String
            Return "検査結果 エラー: "
        End Function

        Public Shared Function GetString972() As String
            Return " / ルビ: "
        End Function

        Public Shared Function GetString973() As String
            Return " / 縦中横: "
        End Function

        ''' <summary>
        ''' 未変換の記法 (unconverted notation) is the last of the " / " segments in this table. A new
        ''' counter added to this line would need its own segment in the same style.
        ''' </summary>
        Public Shared Function GetString974() As String
            Return " / 未変換の記法: "
        End Function

        ''' <summary>
        ''' 975 to 977 repeat the three-way outcome of 958 to 960 for a check run on its own. 978
        ''' and 979 are its failure forms, with 979 taking an appended detail.
        ''' </summary>
        Public Shared Function GetString975() As String
            Return "検査完了: エラーがあります"
        End Function

        Public Shared Function GetString976() As String
            Return "検査完了: 警告があります"
        End Function

        Public Shared Function GetString977() As String
            Return "検査完了: 問題は見つかりませんでした"
        End Function

        Public Shared Function GetString978() As String
            Return "EPUB の検査に失敗しました"
        End Function

        Public Shared Function GetString979() As String
            Return "EPUB の検査に失敗しました: "
        End Function

        ''' <summary>
        ''' This is a .NET standard numeric format: digit grouping with zero decimals. For example,
        ''' 16200.ToString("N0") gives "16,200" under a culture that groups with commas; the
        ''' separator follows the current culture.
        ''' </summary>
        Public Shared Function CountFormat() As String
            Return "N0"
        End Function

        ''' <summary>
        ''' Has the same value as GetString12. Changing this default does not change GetString12, so
        ''' the two can drift apart.
        ''' </summary>
        Public Shared Function DefaultTextMode() As String
            Return "auto-tcy"
        End Function

        ''' <summary>
        ''' Has the same value as GetString13, and the two are independent entries.
        ''' </summary>
        Public Shared Function DefaultTitlePageMode() As String
            Return "generate"
        End Function

        Public Shared Function DocxExtension() As String
            Return ".docx"
        End Function

        ''' <summary>
        ''' This is a font family name, not translated text. It must keep this exact spelling to
        ''' match the installed family.
        ''' </summary>
        Public Shared Function FontFamilyName() As String
            Return "Yu Gothic UI"
        End Function

        ''' <summary>
        ''' 653, 657 and 661 list, with leading dots, the same three types named in the filters in
        ''' 226 and 254. A new image type would need an entry here and a change to those strings.
        ''' </summary>
        Public Shared Function ImageExtension1() As String
            Return ".jpg"
        End Function

        Public Shared Function ImageExtension2() As String
            Return ".jpeg"
        End Function

        Public Shared Function ImageExtension3() As String
            Return ".png"
        End Function

        ''' <summary>
        ''' This shared token is also used for the no-conversion choices, such as 630 and 638, in
        ''' the style of the other mode values.
        ''' </summary>
        Public Shared Function ModeNone() As String
            Return "none"
        End Function

        Public Shared Function OpenFolderButtonText() As String
            Return "フォルダを開く"
        End Function

        Public Shared Function OpenFolderErrorTitle() As String
            Return "フォルダを開けません"
        End Function

        ''' <summary>
        ''' Has the same text as OpenInViewerTitle but is a separate entry.
        ''' </summary>
        Public Shared Function OpenInViewerButtonText() As String
            Return "ビューアで開く"
        End Function

        Public Shared Function OpenInViewerErrorTitle() As String
            Return "ビューアを起動できません"
        End Function

        Public Shared Function OpenInViewerTitle() As String
            Return "ビューアで開く"
        End Function

        ''' <summary>
        ''' This is Explorer's /select switch with an opening quote, and ShellArgumentSuffix
        ''' supplies the closing quote. For example, prefix &amp; "C:\out\book.epub" &amp; suffix
        ''' gives /select,"C:\out\book.epub". The quotes keep a path with spaces together as one
        ''' argument.
        ''' </summary>
        Public Shared Function ShellArgumentPrefix() As String
            Return "/select,"""
        End Function

        Public Shared Function ShellArgumentSuffix() As String
            Return """"
        End Function

        ''' <summary>
        ''' This is a bare executable name, so it is resolved through the normal process-start
        ''' search rather than a full path.
        ''' </summary>
        Public Shared Function ShellFileName() As String
            Return "explorer.exe"
        End Function

        ''' <summary>
        ''' Has the same value as DefaultTextMode, kept as a separate numbered entry.
        ''' </summary>
        Public Shared Function GetString12() As String
            Return "auto-tcy"
        End Function

        ''' <summary>
        ''' Has the same value as DefaultTitlePageMode, kept as a separate numbered entry.
        ''' </summary>
        Public Shared Function GetString13() As String
            Return "generate"
        End Function
    End Class
End Namespace

' String table entries used by EpubValidation/EpubCheckRunner.vb, EpubValidation/InstallLocator.vb, EpubValidation/ResultForm.vb, EpubValidation/EpubCheckResultForm.vb, EpubValidation/ValidationReportForm.vb, EpubValidation/SettingsForm.vb, EpubValidation/AboutForm.vb and EpubValidation/ActivationForm.vb.
Namespace App.Strings
    Partial Friend NotInheritable Class StringTable
        ''' <summary>
        ''' Same font name as GetUiFontName, and GetString8 matches GetCloseButtonText; each pair is
        ''' two separate entries, so changing one leaves its twin as it was.
        ''' </summary>
        Public Shared Function GetString1() As String
            Return "Yu Gothic UI"
        End Function

        Public Shared Function GetString8() As String
            Return "閉じる"
        End Function

        Public Shared Function GetString16() As String
            Return "result"
        End Function

        Public Shared Function GetString17() As String
            Return "report"
        End Function

        ''' <summary>
        ''' Window title reading conversion result, then the success heading saying an EPUB was
        ''' created.
        ''' </summary>
        Public Shared Function GetString18() As String
            Return "変換結果"
        End Function

        Public Shared Function GetString19() As String
            Return "EPUB を作成しました"
        End Function

        ''' <summary>
        ''' Count prefixes chained with the ideographic comma, so joining them with numbers gives
        ''' "エラー: 0、警告: 2、情報: 1"; GetString462/463 and GetString822/823 repeat the first two texts
        ''' as separate entries.
        ''' </summary>
        Public Shared Function GetString20() As String
            Return "エラー: "
        End Function

        Public Shared Function GetString21() As String
            Return "、警告: "
        End Function

        Public Shared Function GetString22() As String
            Return "、情報: "
        End Function

        ''' <summary>
        ''' Messages for three outcomes, from most to least severe: errors found, only warnings,
        ''' neither.
        ''' </summary>
        Public Shared Function GetString23() As String
            Return "エラーが見つかりました。詳細レポートで内容を確認し、原稿を修正してからもう一度変換してください。"
        End Function

        Public Shared Function GetString24() As String
            Return "警告があります。詳細レポートで内容を確認してください。"
        End Function

        Public Shared Function GetString25() As String
            Return "エラーや警告は見つかりませんでした。"
        End Function

        Public Shared Function GetString26() As String
            Return "なし（目次を作成しない設定）"
        End Function

        ''' <summary>
        ''' Count prefixes for chapter files, table-of-contents entries and images, then for ruby,
        ''' tate-chu-yoko, external links and note references; every prefix after the first in each
        ''' group starts with "、" so it appends directly after a number.
        ''' </summary>
        Public Shared Function GetString27() As String
            Return "章ファイル: "
        End Function

        Public Shared Function GetString28() As String
            Return "、目次項目: "
        End Function

        Public Shared Function GetString29() As String
            Return "、画像: "
        End Function

        Public Shared Function GetString30() As String
            Return "ルビ: "
        End Function

        Public Shared Function GetString31() As String
            Return "、縦中横: "
        End Function

        Public Shared Function GetString32() As String
            Return "、外部リンク: "
        End Function

        Public Shared Function GetString33() As String
            Return "、注の参照: "
        End Function

        Public Shared Function GetString34() As String
            Return "目次の作成元: "
        End Function

        Public Shared Function GetString35() As String
            Return "ビューアで開く"
        End Function

        Public Shared Function GetString36() As String
            Return "詳細レポート"
        End Function

        Public Shared Function GetString37() As String
            Return "フォルダーを開く"
        End Function

        ''' <summary>
        ''' Message and captions for a viewer that cannot be found, a launch that fails and an
        ''' output file that no longer exists.
        ''' </summary>
        Public Shared Function GetString38() As String
            Return "電子書籍ビューアが見つかりませんでした。設定画面でビューアの実行ファイルを指定してください。"
        End Function

        Public Shared Function GetString39() As String
            Return "電子書籍ビューア"
        End Function

        Public Shared Function GetString40() As String
            Return "ビューアを起動できませんでした"
        End Function

        Public Shared Function GetString41() As String
            Return "出力ファイルが見つかりません。移動または削除された可能性があります。"
        End Function

        Public Shared Function GetString42() As String
            Return "ファイルが見つかりません"
        End Function

        Public Shared Function GetString43() As String
            Return "explorer.exe"
        End Function

        ''' <summary>
        ''' With "/select," Windows Explorer opens the folder with the named file highlighted; the
        ''' string ends on an opening quote, so the path and a closing quote such as w() follow,
        ''' giving /select,"C:\out\book.epub".
        ''' </summary>
        Public Shared Function GetString44() As String
            Return "/select,"""
        End Function

        Public Shared Function GetString46() As String
            Return "フォルダーを開けませんでした"
        End Function

        Public Shared Function GetString444() As String
            Return ""
        End Function

        ''' <summary>
        ''' Names tied to EPUBCheck: the JAR file name, two directory names and, at GetString449, a
        ''' path file name; Windows file names ignore case, so "EPUBCheck.jar" names the same file.
        ''' </summary>
        Public Shared Function GetString445() As String
            Return "epubcheck.jar"
        End Function

        Public Shared Function GetString446() As String
            Return "epubcheck"
        End Function

        Public Shared Function GetString447() As String
            Return "tools"
        End Function

        Public Shared Function GetString449() As String
            Return "epubcheck_path.txt"
        End Function

        ''' <summary>
        ''' Placeholder text meaning EPUBCheck produced no output.
        ''' </summary>
        Public Shared Function GetString450() As String
            Return "（EPUBCheck からの出力はありませんでした）"
        End Function

        ''' <summary>
        ''' JAVA_HOME, bin and java.exe form the usual JDK layout JAVA_HOME\bin\java.exe, so C:\jdk
        ''' gives C:\jdk\bin\java.exe; PATH is the variable whose semicolon-separated folders
        ''' Windows searches for executables.
        ''' </summary>
        Public Shared Function GetString451() As String
            Return "JAVA_HOME"
        End Function

        Public Shared Function GetString452() As String
            Return "bin"
        End Function

        Public Shared Function GetString453() As String
            Return "java.exe"
        End Function

        Public Shared Function GetString454() As String
            Return "PATH"
        End Function

        Public Shared Function GetString455() As String
            Return "Java"
        End Function

        Public Shared Function GetString456() As String
            Return "Eclipse Adoptium"
        End Function

        Public Shared Function GetString457() As String
            Return "OpenJDK"
        End Function

        ''' <summary>
        ''' Path file name for Java, parallel to epubcheck_path.txt and viewer_path.txt.
        ''' </summary>
        Public Shared Function GetString458() As String
            Return "java_path.txt"
        End Function

        Public Shared Function GetString459() As String
            Return "KantanTategaki"
        End Function

        ''' <summary>
        ''' Includes the leading dot so it appends straight onto a base name.
        ''' </summary>
        Public Shared Function GetString460() As String
            Return ".exe"
        End Function

        ''' <summary>
        ''' Title for the validation result window, then count and exit-code prefixes joined with
        ''' "、" in the same way as GetString20 to GetString22.
        ''' </summary>
        Public Shared Function GetString461() As String
            Return "EPUBCheck 検証結果"
        End Function

        Public Shared Function GetString462() As String
            Return "エラー: "
        End Function

        Public Shared Function GetString463() As String
            Return "、警告: "
        End Function

        Public Shared Function GetString464() As String
            Return "、終了コード: "
        End Function

        ''' <summary>
        ''' MS Gothic gives fixed-width Japanese glyphs, which keeps column-aligned tool output
        ''' lined up.
        ''' </summary>
        Public Shared Function GetString465() As String
            Return "MS Gothic"
        End Function

        Public Shared Function GetString466() As String
            Return "コピー"
        End Function

        Public Shared Function GetString467() As String
            Return "保存..."
        End Function

        Public Shared Function GetString468() As String
            Return "========================================"
        End Function

        Public Shared Function GetString470() As String
            Return "EPUBCheck: "
        End Function

        Public Shared Function GetString471() As String
            Return "Java: "
        End Function

        Public Shared Function GetString472() As String
            Return "終了コード: "
        End Function

        Public Shared Function GetString473() As String
            Return "警告: "
        End Function

        Public Shared Function GetString474() As String
            Return "検証結果を保存"
        End Function

        ''' <summary>
        ''' WinForms FileDialog.Filter syntax: description and pattern alternate, split by "|",
        ''' giving two choices, text files (*.txt) and all files (*.*).
        ''' </summary>
        Public Shared Function GetString475() As String
            Return "テキスト ファイル (*.txt)|*.txt|すべてのファイル (*.*)|*.*"
        End Function

        ''' <summary>
        ''' Extension written without a leading dot, unlike GetString460.
        ''' </summary>
        Public Shared Function GetString476() As String
            Return "txt"
        End Function

        Public Shared Function GetString477() As String
            Return "EPUBCheck検証結果.txt"
        End Function

        Public Shared Function GetString478() As String
            Return "保存できませんでした"
        End Function

        Public Shared Function GetString479() As String
            Return "コピーできませんでした"
        End Function

        ''' <summary>
        ''' GetString583, GetString584 and GetString592 return the same name, while GetString589
        ''' adds ".exe" and GetString590 and t() contain a space, so exact comparisons between these
        ''' spellings fail.
        ''' </summary>
        Public Shared Function GetString583() As String
            Return "EpubViewer"
        End Function

        Public Shared Function GetString584() As String
            Return "EpubViewer"
        End Function

        Public Shared Function GetString585() As String
            Return "Viewer"
        End Function

        Public Shared Function GetString586() As String
            Return "viewer_path.txt"
        End Function

        Public Shared Function GetString587() As String
            Return "電子書籍ビューアの実行ファイルが見つかりません。設定画面で場所を指定してください。"
        End Function

        Public Shared Function GetString588() As String
            Return "開く EPUB ファイルが見つかりません。"
        End Function

        Public Shared Function GetString589() As String
            Return "EpubViewer.exe"
        End Function

        Public Shared Function GetString590() As String
            Return "EPUB Viewer.exe"
        End Function

        ''' <summary>
        ''' Wildcard pattern for any .exe file, in the form taken by .NET directory enumeration.
        ''' </summary>
        Public Shared Function GetString591() As String
            Return "*.exe"
        End Function

        Public Shared Function GetString592() As String
            Return "EpubViewer"
        End Function

        ''' <summary>
        ''' Windows registry keys holding uninstall entries for installed programs; on 64-bit
        ''' Windows the WOW6432Node path holds the entries of 32-bit programs, so each key lists
        ''' only part of the installs.
        ''' </summary>
        Public Shared Function GetString593() As String
            Return "Software\Microsoft\Windows\CurrentVersion\Uninstall"
        End Function

        Public Shared Function GetString594() As String
            Return "Software\WOW6432Node\Microsoft\Windows\CurrentVersion\Uninstall"
        End Function

        ''' <summary>
        ''' Standard value names inside each uninstall subkey: the program's shown name and its
        ''' install folder.
        ''' </summary>
        Public Shared Function GetString595() As String
            Return "DisplayName"
        End Function

        Public Shared Function GetString596() As String
            Return "InstallLocation"
        End Function

        Public Shared Function GetString602() As String
            Return "キャンセル"
        End Function

        Public Shared Function GetString822() As String
            Return "エラー: "
        End Function

        Public Shared Function GetString823() As String
            Return "、警告: "
        End Function

        ''' <summary>
        ''' Reads as no errors, warnings, for the case where the error count is zero.
        ''' </summary>
        Public Shared Function GetString824() As String
            Return "エラーなし、警告: "
        End Function

        Public Shared Function GetString825() As String
            Return "エラーや警告は見つかりませんでした。"
        End Function

        Public Shared Function GetString826() As String
            Return "保存..."
        End Function

        Public Shared Function GetString827() As String
            Return "コピー"
        End Function

        ''' <summary>
        ''' Confirmation that the report was copied to the clipboard.
        ''' </summary>
        Public Shared Function GetString828() As String
            Return "レポートをクリップボードにコピーしました。"
        End Function

        Public Shared Function GetString829() As String
            Return "検査レポートを保存"
        End Function

        ''' <summary>
        ''' Same two-choice filter as GetString475, held as its own entry.
        ''' </summary>
        Public Shared Function GetString830() As String
            Return "テキスト ファイル (*.txt)|*.txt|すべてのファイル (*.*)|*.*"
        End Function

        ''' <summary>
        ''' Starts with an underscore so it appends to a base name: "book" plus this gives
        ''' "book_検査レポート.txt".
        ''' </summary>
        Public Shared Function GetString831() As String
            Return "_検査レポート.txt"
        End Function

        ''' <summary>
        ''' Ends in " - ", so appending a name gives "設定 - name".
        ''' </summary>
        Public Shared Function GetString832() As String
            Return "設定 - "
        End Function

        Public Shared Function GetString833() As String
            Return "外部ツールの設定"
        End Function

        ''' <summary>
        ''' Instruction text stating that applying an empty field clears the setting.
        ''' </summary>
        Public Shared Function GetString834() As String
            Return "電子書籍ビューア、EPUBCheck、Java の場所を指定します（空欄で適用すると解除）。"
        End Function

        Public Shared Function GetString835() As String
            Return "Java"
        End Function

        Public Shared Function GetString836() As String
            Return "適用"
        End Function

        Public Shared Function GetString837() As String
            Return "バージョン情報"
        End Function

        Public Shared Function GetString838() As String
            Return "自動検出"
        End Function

        Public Shared Function GetString839() As String
            Return "見つかりました"
        End Function

        Public Shared Function GetString840() As String
            Return "見つかりません"
        End Function

        ''' <summary>
        ''' Status label prefix; the two entries before it read found and not found.
        ''' </summary>
        Public Shared Function GetString841() As String
            Return "状態: "
        End Function

        Public Shared Function GetString842() As String
            Return "電子書籍ビューアの実行ファイルを選択"
        End Function

        Public Shared Function GetString843() As String
            Return "実行ファイル (*.exe)|*.exe|すべてのファイル (*.*)|*.*"
        End Function

        Public Shared Function GetString844() As String
            Return "EPUBCheck の JAR ファイル (epubcheck.jar) を選択"
        End Function

        Public Shared Function GetString845() As String
            Return "JAR ファイル (*.jar)|*.jar|すべてのファイル (*.*)|*.*"
        End Function

        Public Shared Function GetString846() As String
            Return "Java の実行ファイル (java.exe) を選択"
        End Function

        ''' <summary>
        ''' Three-choice filter whose first pattern is the exact file name java.exe, so only that
        ''' file is listed until another choice is picked.
        ''' </summary>
        Public Shared Function GetString847() As String
            Return "Java 実行ファイル (java.exe)|java.exe|実行ファイル (*.exe)|*.exe|すべてのファイル (*.*)|*.*"
        End Function

        ''' <summary>
        ''' Starts mid-sentence with "には、", so a tool name goes in front: 電子書籍ビューア plus this reads
        ''' that the viewer must be an existing .exe or left blank.
        ''' </summary>
        Public Shared Function GetString848() As String
            Return "には、存在する実行ファイル（.exe）を指定するか、空欄にしてください。"
        End Function

        Public Shared Function GetString849() As String
            Return "設定の確認"
        End Function

        Public Shared Function GetString850() As String
            Return "EPUBCheck には、存在する epubcheck.jar を指定するか、空欄にしてください。"
        End Function

        Public Shared Function GetString851() As String
            Return "Java には、存在する java.exe を指定するか、空欄にしてください。"
        End Function

        ''' <summary>
        ''' Errors for a missing EPUBCheck JAR, a missing EPUB to validate and a missing Java.
        ''' </summary>
        Public Shared Function GetString900() As String
            Return "EPUBCheck（epubcheck.jar）が見つかりません。設定画面で場所を指定してください。"
        End Function

        Public Shared Function GetString901() As String
            Return "検証する EPUB ファイルが見つかりません。"
        End Function

        Public Shared Function GetString902() As String
            Return "Java が見つかりません。Java をインストールするか、設定画面で java.exe の場所を指定してください。"
        End Function

        Public Shared Function GetString903() As String
            Return "epubcheck"
        End Function

        Public Shared Function GetString904() As String
            Return "book.epub"
        End Function

        ''' <summary>
        ''' -D sets a Java system property, here UTF-8 for file and standard-error encoding; the
        ''' java launcher hands everything after "-jar file" to the program, so these options go
        ''' before -jar, as in java -Dfile.encoding=UTF-8 -Dstderr.encoding=UTF-8 -jar epubcheck.jar
        ''' book.epub.
        ''' </summary>
        Public Shared Function GetString905() As String
            Return "-Dfile.encoding=UTF-8"
        End Function

        Public Shared Function GetString906() As String
            Return "-Dstderr.encoding=UTF-8"
        End Function

        Public Shared Function GetString907() As String
            Return "-jar"
        End Function

        Public Shared Function GetString908() As String
            Return "EPUBCheck を起動できませんでした。"
        End Function

        ''' <summary>
        ''' (?m) lets ^ match at every line start, so a line beginning "ERROR(" or "FATAL(" matches
        ''' while an indented "  ERROR(" does not.
        ''' </summary>
        Public Shared Function GetString909() As String
            Return "(?m)^(?:ERROR|FATAL)\("
        End Function

        ''' <summary>
        ''' Same line-start rule for warnings; a line beginning with INFO matches neither pattern.
        ''' </summary>
        Public Shared Function GetString910() As String
            Return "(?m)^WARNING\("
        End Function

        Public Shared Function GetAppFolderName() As String
            Return "KantanTategakiConverter"
        End Function

        Public Shared Function GetCloseButtonText() As String
            Return "閉じる"
        End Function

        ''' <summary>
        ''' Guid.ToString("N") gives 32 lowercase hex digits with no hyphens or braces.
        ''' </summary>
        Public Shared Function GetGuidFormat() As String
            Return "N"
        End Function

        Public Shared Function GetUiFontName() As String
            Return "Yu Gothic UI"
        End Function

        ''' <summary>
        ''' Returns the same text as GetAppFolderName, as a separate entry.
        ''' </summary>
        Public Shared Function H() As String
            Return "KantanTategakiConverter"
        End Function

        ''' <summary>
        ''' Same spelling, with a space, as GetString590 without its .exe suffix.
        ''' </summary>
        Public Shared Function t() As String
            Return "EPUB Viewer"
        End Function

        ''' <summary>
        ''' Four quotes in VB yield one double-quote character; appended after a path, it closes the
        ''' quote that GetString44 leaves open.
        ''' </summary>
        Public Shared Function w() As String
            Return """"
        End Function
    End Class
End Namespace

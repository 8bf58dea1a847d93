#!/usr/bin/perl
# Stand-in for B2-xml's MCB2-conv.pl (XML <-> MC-B2 text converter); not the real MCB2-conv.pl.
# Written from what B2-xmlUTL's ツール > 変換 job needs, for running it under Mono on Debian.
#
#   perl MCB2-conv.pl MODE INFILE OUTFILE TABLE1.pmb TABLE2.p2s IN_ENC OUT_ENC [FILTER.pl]
#   MODE 1 = XML document -> MC-B2 text, 2 = MC-B2 text -> XML document.
#   Exit 0 = success; 1 = failure, with the reason on stderr.
#
# Tables (UTF-8): TABLE1 holds "tag TAB p|c TAB y|n" lines, TABLE2 the <Para-rule> and
# <Inline-rule> sections, as B2-xmlUTL writes them into a .b2x (mdlLoadSave.vb).
#
# Simplifications (this is a stand-in):
#  - Only single-element rules are used. A block of an element and its own end tag,
#    <"p"><M p>$1¶<"p_end"><M p_end>, counts as p's rule; other blocks (several ¶ pieces or
#    several <M ...>) and _end/_empty rules are skipped with a note on stderr.
#  - "/ ctx /" contexts and "{ popContext, pushContext x }" are ignored; rules without a
#    context are tried before rules with one. $2, $3 ... (block contents) become empty.
#  - B2-xmlUTL writes rules whose replacement is 【×】対象外 as "#" comment lines. "#" lines are
#    comments here, so such elements have no rule and give their text alone (an uncommented
#    【×】対象外 rule is dropped the same way).
#  - Elements without text give no line. MC-B2 text is not escaped, so text that looks like a
#    replacement is read back as markup. Reverse: a line matching no paragraph rule is kept
#    as plain text inside the root element.
use strict;
use warnings;
use utf8;
use Encode qw(decode encode find_encoding);
use File::Temp qw(tempfile);

$| = 1;
my $TAISYOGAI = '【×】対象外';
my %ENT = (lt => '<', gt => '>', amp => '&', quot => '"', apos => "'");
my (%kind, $rootname, @prules, @irules);

my ($mode, $in, $out, $t1, $t2, $inenc, $outenc, $filter) = @ARGV;
eval { main(); 1 } or do {
    (my $e = $@) =~ s/( at \S+ line \d+\.?)?\n?$//;
    $e = encode('utf-8', $e) if utf8::is_utf8($e);
    print STDERR "MCB2-conv.pl (stand-in): error: $e\n";
    exit 1;
};
exit 0;

sub main {
    @ARGV >= 7 or die "usage: perl MCB2-conv.pl MODE INFILE OUTFILE TABLE1.pmb TABLE2.p2s IN_ENC OUT_ENC [FILTER.pl]\n";
    $mode =~ /^[12]$/ or die "MODE must be 1 (XML -> MC-B2) or 2 (MC-B2 -> XML), not '$mode'\n";
    $filter = undef if defined $filter && $filter eq '';
    my @need = ([$in, 'input file'], [$t1, 'table 1 (.pmb)'], [$t2, 'table 2 (.p2s)']);
    push @need, [$filter, 'filter'] if defined $filter;
    -f $_->[0] or die "$_->[1] not found: $_->[0]\n" for @need;
    find_encoding($_) or die "unknown encoding: $_\n" for $inenc, $outenc;
    load_tables($t1, $t2);
    $mode == 1 ? forward() : reverse_conv();
}

# ---- tables --------------------------------------------------------------------------------
sub load_tables {
    my $sec = '0';    # '0' table 1, 'p' para rules, 'i' inline rules, '' between sections
    my ($n, $skipped) = (0, 0);
    LINE: for my $line (map { read_lines($_) } @_) {
        $line =~ s/^\t+//;
        next if $line eq '' || $line =~ /^#/;
        if ($line =~ m{^<(/?)(para|inline)-rule>}i) { $sec = $1 ? '' : lc substr($2, 0, 1); next }
        if ($sec eq '0') {
            my ($tag, $pc) = split /\s+/, $line;
            if (defined $pc && $pc =~ /^[pc]$/) { $kind{$tag} //= $pc; $rootname //= $tag }
            next;
        }
        next unless $sec eq 'p' || $sec eq 'i';
        my ($search, $repl) = $line =~ /^(.*?)\s+:\s+(.*)$/ ? ($1, $2)
                            : $line =~ /^(.*?):(.*)$/ ? ($1, $2) : next;
        my $ctx = $search =~ s{^\s*/[^/]*/}{} ? 1 : 0;
        $repl =~ s/^\s*\{[^}]*\}//;
        s/^\s+|\s+$//g for $search, $repl;
        next if index($repl, $TAISYOGAI) >= 0;
        my @els;
        for my $p ($sec eq 'p' ? split(/¶/, $search) : grep { /\S/ } split(/<M /, $search)) {
            $p =~ s/^\s+|\s+$//g;
            $p = "<M $p" if $sec eq 'i';
            $p =~ s/^<"[^"]*">//;
            $p =~ /^<M ([^\s>]+)\s*((?:[^>"]|"[^"]*")*)>/ or do { note("unreadable rule skipped: $line"); next LINE };
            push @els, [$1, $2];
        }
        my $name = @els ? $els[0][0] : '';
        @els = grep { $_->[0] ne "${name}_end" } @els;
        if (@els != 1 || $name =~ /_(end|empty)$/) { $skipped++; next }
        my @attrs;
        push @attrs, [$1, unent($2)] while $els[0][1] =~ /([^\s=]+)="([^"]*)"/g;
        my $r = { name => $name, attrs => \@attrs, repl => $repl, ctx => $ctx, i => $n++ };
        compile($r);
        push @{ $sec eq 'p' ? \@prules : \@irules }, $r;
    }
    defined $rootname or die "table 1 names no elements ($_[0])\n";
    note("$skipped multi-element/_end/_empty rule(s) ignored") if $skipped;
    @$_ = ((grep { !$_->{ctx} } @$_), (grep { $_->{ctx} } @$_)) for \@prules, \@irules;
}

# Build the reverse-matching regexes of a rule from its replacement.
sub compile {
    my ($r) = @_;
    my ($re, $lit) = ('', '');
    $r->{keys} = [];
    for my $part (split /(\$ATTRVAL\[[^\]]*\]|\$ATTRS|\$\d+)/, $r->{repl}) {
        if ($part =~ /^\$(?:ATTRVAL\[([^\]]*)\]|(ATTRS)|(\d+))$/) {
            push @{ $r->{keys} }, defined $1 ? "\@$1" : defined $2 ? 'ATTRS' : "\$$3";
            $re .= '(.*?)';
        } else { $re .= quotemeta $part; $lit .= $part }
    }
    $r->{lit} = length $lit;
    $r->{pre} = qr/^$re$/s;              # whole line (paragraph rules)
    $re =~ s/\(\.\*\?\)$/([^<]*)/;       # a capture at the very end runs up to the next '<'
    $r->{ire} = qr/^$re/s;               # start of text (inline rules)
}

# ---- forward: XML -> MC-B2 -----------------------------------------------------------------
sub forward {
    my $bytes = slurp($in);
    my $enc = $bytes =~ /^\xEF\xBB\xBF/ ? 'utf-8' : $bytes =~ /^\xFF\xFE/ ? 'UTF-16LE'
            : $bytes =~ /^\xFE\xFF/ ? 'UTF-16BE'
            : $bytes =~ /^\s*<\?xml[^>]*?encoding\s*=\s*["']([^"']+)/ ? $1 : $inenc;
    find_encoding($enc) or die "unknown encoding '$enc' named in $in\n";
    my $xml = decode($enc, $bytes);
    $xml =~ s/^\x{FEFF}//;
    my @lines;
    para(parse_xml($xml), \@lines);
    write_file($out, encode($outenc, join('', map { "$_\r\n" } @lines)));
    return unless $filter;
    run_filter($filter, $out, "$out.filter$$");
    rename "$out.filter$$", $out or die "cannot replace $out: $!\n";
}

# A paragraph element gives one line per run of its own text, with the lines of the
# paragraph elements inside it in between (document order).
sub para {
    my ($n, $lines) = @_;
    my $t = '';
    for my $x (content($n), undef) {    # the final undef flushes the last run of text
        if (defined $x && !ref $x) { $t .= $x; next }
        $t =~ s/^ +| +$//g;
        push @$lines, apply(find_rule(\@prules, $n), $n, $t) if $t ne '';
        $t = '';
        para($x, $lines) if $x;
    }
}

# Content of an element in order: text (inline rules applied) and paragraph elements.
sub content {
    my ($n) = @_;
    my @parts;
    for my $k (@{ $n->{kids} }) {
        my $kd = ref $k ? $kind{ $k->{name} } // '' : 'text';
        if ($kd eq 'text' || $kd eq 'p') { push @parts, $k; next }
        my @sub = content($k);
        if ($kd eq 'c') {
            push @parts, apply(find_rule(\@irules, $k), $k, join '', grep { !ref } @sub), grep { ref } @sub;
        } else { push @parts, @sub }    # not in table 1: its text belongs to the parent
    }
    return @parts;
}

sub find_rule {
    my ($rules, $n) = @_;
    my %a = map { @$_ } @{ $n->{attrs} };
    for my $r (@$rules) {
        next unless $r->{name} eq $n->{name};
        return $r unless grep { ($a{ $_->[0] } // "\0") ne $_->[1] } @{ $r->{attrs} };
    }
    return undef;
}

sub apply {
    my ($r, $n, $text) = @_;
    return $text unless $r;
    my %a = map { @$_ } @{ $n->{attrs} };
    my $all = join ' ', map { qq($_->[0]="$_->[1]") } @{ $n->{attrs} };
    (my $s = $r->{repl}) =~ s{\$(?:ATTRVAL\[([^\]]*)\]|(ATTRS)|(\d+))}
        {defined $1 ? ($a{$1} // '') : defined $2 ? $all : $3 == 1 ? $text : ''}ge;
    return $s;
}

# Tiny XML reader: returns the root element as { name, attrs => [[k, v], ...], kids => [...] },
# kids being text strings (tabs and line breaks removed) or elements.
sub parse_xml {
    my ($s) = @_;
    my @stack = ({ name => '', attrs => [], kids => [] });
    while ($s =~ /\G(?:<!--.*?-->|<\?.*?\?>|<!DOCTYPE(?:[^\[>]|\[.*?\])*>|<!\[CDATA\[(.*?)\]\]>
                  |<\/([^\s>]+)\s*>|<([^\s\/>!?]+)((?:\s+[^\s=\/>]+\s*=\s*(?:"[^"]*"|'[^']*'))*)\s*(\/?)>
                  |([^<]+))/gcsx) {
        my ($cdata, $end, $start, $attrs, $empty, $text) = ($1, $2, $3, $4, $5, $6);
        if (defined $cdata || defined $text) {
            my $t = defined $cdata ? $cdata : unent($text);
            $t =~ tr/\t\r\n//d;
            push @{ $stack[-1]{kids} }, $t if $t ne '' && @stack > 1;
        } elsif (defined $end) {
            @stack > 1 && $stack[-1]{name} eq $end or die "XML error: unexpected </$end>\n";
            pop @stack;
        } elsif (defined $start) {
            my @a;
            push @a, [$1, unent($2 // $3)] while $attrs =~ /([^\s=]+)\s*=\s*(?:"([^"]*)"|'([^']*)')/g;
            my $n = { name => $start, attrs => \@a, kids => [] };
            push @{ $stack[-1]{kids} }, $n;
            push @stack, $n unless $empty;
        }
    }
    my $pos = pos($s) // 0;
    $pos == length $s or die "XML error near: " . substr($s, $pos, 40) . "\n";
    @stack == 1 or die "XML error: <$stack[-1]{name}> is not closed\n";
    my ($root) = grep { ref } @{ $stack[0]{kids} };
    return $root // die "XML error: no root element\n";
}

# ---- reverse: MC-B2 -> XML -----------------------------------------------------------------
sub reverse_conv {
    my $src = $in;
    if ($filter) { (undef, $src) = tempfile(UNLINK => 1); run_filter($filter, $in, $src) }
    my $text = decode($inenc, slurp($src));
    $text =~ s/^\x{FEFF}//;
    my @pr = sort { $b->{lit} <=> $a->{lit} || $a->{i} <=> $b->{i} } @prules;
    @irules = sort { $b->{lit} <=> $a->{lit} || $a->{i} <=> $b->{i} } grep { $_->{lit} } @irules;
    my $body = '';
    for my $line (split /\r?\n|\r/, $text) {
        next unless $line =~ /\S/;
        my $x;
        for my $r (@pr) {
            my @v = $line =~ $r->{pre} or next;
            $x = build($r, \@v);
            last;
        }
        $body .= ($x // inline_xml($line)) . "\r\n";
    }
    my $doc = qq(<?xml version="1.0" encoding="$outenc"?>\r\n<$rootname>\r\n$body</$rootname>\r\n);
    write_file($out, encode($outenc, $doc, Encode::FB_XMLCREF | Encode::LEAVE_SRC));
}

# Text that may hold inline replacements -> escaped XML with inline elements.
sub inline_xml {
    my ($s) = @_;
    my $x = '';
    CHAR: while ($s ne '') {
        for my $r (@irules) {
            my @v = $s =~ $r->{ire} or next;
            my $len = $+[0] or next;
            substr($s, 0, $len, '');
            $x .= build($r, \@v);
            next CHAR;
        }
        $x .= esc(substr($s, 0, 1, ''));
    }
    return $x;
}

# One element from a rule and the values captured for its placeholders.
sub build {
    my ($r, $v) = @_;
    my %cap;
    @cap{ @{ $r->{keys} } } = @$v;
    my @attrs = @{ $r->{attrs} };
    my %seen = map { $_->[0] => 1 } @attrs;
    if (defined $cap{ATTRS}) {
        while ($cap{ATTRS} =~ /([^\s=]+)="([^"]*)"/g) { push @attrs, [$1, $2] unless $seen{$1}++ }
    }
    for my $k (@{ $r->{keys} }) {
        push @attrs, [substr($k, 1), $cap{$k}] if $k =~ /^\@/ && !$seen{ substr($k, 1) }++;
    }
    my $tag = $r->{name} . join '', map { qq( $_->[0]=") . esc($_->[1]) . '"' } @attrs;
    my $t = $cap{'$1'};
    return defined $t ? "<$tag>" . inline_xml($t) . "</$r->{name}>" : "<$tag/>";
}

# ---- helpers -------------------------------------------------------------------------------
sub esc { my $s = shift; $s =~ s/&/&amp;/g; $s =~ s/</&lt;/g; $s =~ s/>/&gt;/g; $s =~ s/"/&quot;/g; $s }

sub unent {
    my $s = shift;
    $s =~ s/&(?:#x([0-9a-fA-F]+)|#(\d+)|(lt|gt|amp|quot|apos));/
        defined $1 ? chr hex $1 : defined $2 ? chr $2 : $ENT{$3}/ge;
    return $s;
}

sub slurp { open my $fh, '<:raw', $_[0] or die "cannot read $_[0]: $!\n"; local $/; return <$fh> // '' }

sub write_file {
    open my $fh, '>:raw', $_[0] or die "cannot write $_[0]: $!\n";
    print $fh $_[1];
    close $fh or die "cannot write $_[0]: $!\n";
}

sub read_lines { (my $t = decode('utf-8', slurp($_[0]))) =~ s/^\x{FEFF}//; return split /\r?\n/, $t }

# Run FILTER with the same perl: bytes of $from on its stdin, its stdout into $to.
sub run_filter {
    my ($f, $from, $to) = @_;
    open my $oldin, '<&', \*STDIN or die "cannot dup stdin: $!\n";
    open my $oldout, '>&', \*STDOUT or die "cannot dup stdout: $!\n";
    open STDIN, '<', $from or die "cannot read $from: $!\n";
    open STDOUT, '>', $to or die "cannot write $to: $!\n";
    my $rc = system($^X, $f);
    open STDIN, '<&', $oldin;
    open STDOUT, '>&', $oldout;
    $rc == 0 or unlink($to), die "filter $f failed (" . ($rc == -1 ? "cannot run: $!" : "exit status " . ($? >> 8)) . ")\n";
}

sub note { print STDERR encode('utf-8', "MCB2-conv.pl (stand-in): note: $_[0]\n") }
